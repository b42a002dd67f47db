Imports System.Xml
Imports System.IO
Imports System.Xml.Serialization
Imports LumenWorks.Framework.IO.Csv

Namespace ValsaVex.Data
#Region " Common Functions"
    ''' <summary>
    ''' A single shared, stateless helper; callers reach ReplaceQuotes through the class name
    ''' without creating an instance.
    ''' </summary>
    Public Class CommonUtility
        ''' <summary>
        ''' Doubles each single quote for use inside a quoted SQL literal, e.g. O'Brien becomes
        ''' O''Brien. A Nothing argument throws on the ToString call.
        ''' </summary>
        Public Shared Function ReplaceQuotes(ByVal name As String) As String
            ' Only the apostrophe is changed, and every occurrence is doubled. A value that
            ' already holds two quotes in a row ends up with four, and calling this twice on the
            ' same text doubles them twice.
            Return Replace(name.ToString(), "'", "''")
        End Function
    End Class

    ''' <summary>
    ''' Shared loaders with no state between calls. GetValsaVexDataObject turns an XML file into an
    ''' object graph rooted at a given type. ReadCSV, which Customer.GetDataTable calls, appends CSV
    ''' records to a DataTable the caller has already built.
    ''' </summary>
    Public Class Controllers
        ''' <summary>
        ''' Deserializes an XML file into an instance of DataType, and the caller casts the result.
        ''' The root element must match the type's XmlRoot, which is "valsavex" for Sales, Payments
        ''' and Purchases.
        ''' </summary>
        Public Shared Function GetValsaVexDataObject(ByVal File As String, ByVal DataType As Type) As Object
            ' Holds the whole file as text, so the document sits in memory twice: once as this
            ' string and again as the byte array built from it below.
            Dim xmlfileData As String = String.Empty
            ' With no encoding argument the reader honours a byte order mark and otherwise decodes
            ' as UTF-8. A missing or unreadable file throws here, before any stream exists.
            Dim sr As StreamReader = New IO.StreamReader(File)

            ' ReadToEnd consumes the reader in one call, so the serializer works only on the
            ' in-memory copy and never touches the file itself.
            xmlfileData = sr.ReadToEnd()
            ' Closing before the parse means the file handle is already released if Deserialize
            ' throws afterwards.
            sr.Close()
            Dim MemoryData As System.IO.Stream
            ' The text was read as UTF-8, so encoding it back to UTF-8 hands the serializer the
            ' file's own bytes, as the XML declaration names them.
            MemoryData = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(xmlfileData))
            ' A new MemoryStream starts at position 0, so Deserialize reads the document from its
            ' first byte.
            Return ConverXMLTOObjects(MemoryData, DataType)
        End Function

        ''' <summary>
        ''' The type handed in must be public and have a public parameterless constructor, or the
        ''' XmlSerializer constructor throws. The data classes here get one implicitly, so adding a
        ''' constructor with parameters to any of them also needs an explicit parameterless one.
        ''' </summary>
        Private Shared Function ConverXMLTOObjects(ByVal FileData As System.IO.Stream, ByVal DataType As System.Type) As Object
            Dim serializer As XmlSerializer
            ' The serializer maps every type reachable from DataType, so one built for Sales also
            ' covers Invoice, Customer and InvoiceAmts.
            serializer = New XmlSerializer(DataType)
            ' Malformed XML, or a root element that does not match DataType, raises
            ' InvalidOperationException from Deserialize.
            Return serializer.Deserialize(FileData)
        End Function

        ''' <summary>
        ''' Appends one row to dt per CSV record and returns the same dt instance. Fields are copied
        ''' by position, so the column order of dt must follow the field order of the file.
        ''' </summary>
        Public Shared Function ReadCSV(ByVal TableName As String, ByVal dt As DataTable, ByVal fileName As String) As DataTable
            ' Opened before the Try, so a missing file raises FileNotFoundException straight to
            ' the caller without running the Finally block, which would have no reader to close in
            ' that case.
            Dim sr As New System.IO.StreamReader(fileName)
            Try

                ' False means no header row, so the first line is imported as a data record like
                ' any other.
                Dim Reader As CsvReader = New CsvReader(sr, False)
                Dim rowCount As Int32 = 0

                ' ReadNextRecord returns False once the input is exhausted, so an empty file adds
                ' no rows and dt is returned exactly as it was passed in.
                While Reader.ReadNextRecord()
                    ' NewRow gives a detached row with every cell DBNull, the default value of
                    ' these columns. Cells the inner loop does not set stay DBNull, and LoadObject
                    ' reads those as absent.
                    Dim dRow As DataRow = dt.NewRow()
                    ' i is an Int16, so its range caps the column index at 32767.
                    Dim i As Int16 = 0
                    ' i indexes dt's columns as well as the record's fields, so a record wider
                    ' than dt throws on dRow(i).
                    While i < Reader.FieldCount - 1

                        ' Reader(i) yields a string, and a DataColumn created with only a name has
                        ' DataType String, so the cell stores the text without any type
                        ' conversion.
                        dRow(i) = FileUtility.RemoveNonAsciiChars(Reader(i))

                        i = i + 1
                    End While
                    ' The row joins dt only after its cells are set. A record that throws partway
                    ' through adds nothing, while rows from earlier records remain in the caller's
                    ' table.
                    dt.Rows.Add(dRow)
                    rowCount = rowCount + 1
                End While
            Catch ex As Exception
                Throw ex
            Finally
                ' Runs on success and on failure, so the file handle is released even when a
                ' record fails to load.
                sr.Close()
            End Try
            ' Returns the caller's own table. Rows that were in dt before the call stay in front,
            ' and the new records follow in file order.
            Return dt
        End Function
    End Class
#End Region

#Region "Customer"
    ''' <summary>
    ''' One customer record, filled either from a CSV row via LoadObject or by XmlSerializer from a
    ''' &lt;Customer&gt; element inside an invoice. In the XML case, properties map to child
    ''' elements by property name, so the code arrives as &lt;CustomerCode&gt; rather than CODE.
    ''' Every string defaults to String.Empty, so a missing value leaves "" rather than Nothing.
    ''' </summary>
    <Serializable(), XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class Customer

        Private _CustomerCode As String = String.Empty
        Private _Add As String = String.Empty
        Private _Add1 As String = String.Empty
        Private _Add2 As String = String.Empty
        Private _CoEmail As String = String.Empty
        Private _CoFax As String = String.Empty
        Private _CoName As String = String.Empty
        Private _PhHOME As String = String.Empty
        Private _Name As String = String.Empty
        Private _PCODE As String = String.Empty
        Private _STATE As String = String.Empty
        Private _Sub As String = String.Empty
        Private _Surname As String = String.Empty
        Private _Title As String = String.Empty
        Private _PhWORK As String = String.Empty
        Private _CUST_HDR As String = String.Empty
        Private _COPH As String = String.Empty
        Private _OFFLINECUSTOMER As String = String.Empty
        Private _CUSTMOB As String = String.Empty
        Private _CUSTWEB As String = String.Empty
        Private _SHNAME As String = String.Empty
        Private _SHATTENTION As String = String.Empty
        Private _SHADD As String = String.Empty
        Private _SHADD1 As String = String.Empty
        Private _SHADD2 As String = String.Empty
        Private _SHSUB As String = String.Empty
        Private _SHSTATE As String = String.Empty
        Private _SHPCODE As String = String.Empty
        Private _SHTEL As String = String.Empty
        Private _INACTIVE As String = String.Empty
        Private _CUSTRWDID As String = String.Empty
        Private _DATECREATED As String = String.Empty
        Private _JOBTITLE As String = String.Empty
        Private _COINDUSTRYTYPE As String = String.Empty
        Private _UPDATEDDATE As String = String.Empty
        Private _FULL_NAME As String = String.Empty
        Private _ONACCOUNT As String = String.Empty

        ''' <summary>
        ''' CustomerCode is the only property whose CSV column name differs; LoadObject reads it
        ''' from "CODE".
        ''' </summary>
        Public Property CustomerCode() As String
            Get
                Return Me._CustomerCode
            End Get
            Set(ByVal Value As String)
                Me._CustomerCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Read from CSV column ADD, the sixth field of each record (index 5).
        ''' </summary>
        Public Property Add() As String
            Get
                Return Me._Add
            End Get
            Set(ByVal Value As String)
                Me._Add = Value
            End Set
        End Property

        Public Property Add1() As String
            Get
                Return Me._Add1
            End Get
            Set(ByVal Value As String)
                Me._Add1 = Value
            End Set
        End Property

        Public Property Add2() As String
            Get
                Return Me._Add2
            End Get
            Set(ByVal Value As String)
                Me._Add2 = Value
            End Set
        End Property

        Public Property CoEmail() As String
            Get
                Return Me._CoEmail
            End Get
            Set(ByVal Value As String)
                Me._CoEmail = Value
            End Set
        End Property

        Public Property CoFax() As String
            Get
                Return Me._CoFax
            End Get
            Set(ByVal Value As String)
                Me._CoFax = Value
            End Set
        End Property

        Public Property CoName() As String
            Get
                Return Me._CoName
            End Get
            Set(ByVal Value As String)
                Me._CoName = Value
            End Set
        End Property

        Public Property PhHOME() As String
            Get
                Return Me._PhHOME
            End Get
            Set(ByVal Value As String)
                Me._PhHOME = Value
            End Set
        End Property

        ''' <summary>
        ''' Name and Surname are separate CSV columns, and FULL_NAME is its own column too; nothing
        ''' in this class builds FULL_NAME from the other two.
        ''' </summary>
        Public Property Name() As String
            Get
                Return Me._Name
            End Get
            Set(ByVal Value As String)
                Me._Name = Value
            End Set
        End Property

        Public Property PCODE() As String
            Get
                Return Me._PCODE
            End Get
            Set(ByVal Value As String)
                Me._PCODE = Value
            End Set
        End Property

        Public Property STATE() As String
            Get
                Return Me._STATE
            End Get
            Set(ByVal Value As String)
                Me._STATE = Value
            End Set
        End Property

        ''' <summary>
        ''' The brackets only escape the VB keyword. Reflection reports the property name as Sub, so
        ''' LoadObject reads column SUB and XmlSerializer expects a Sub element.
        ''' </summary>
        Public Property [Sub]() As String
            Get
                Return Me._Sub
            End Get
            Set(ByVal Value As String)
                Me._Sub = Value
            End Set
        End Property

        Public Property Surname() As String
            Get
                Return Me._Surname
            End Get
            Set(ByVal Value As String)
                Me._Surname = Value
            End Set
        End Property

        Public Property Title() As String
            Get
                Return Me._Title
            End Get
            Set(ByVal Value As String)
                Me._Title = Value
            End Set
        End Property

        Public Property PhWORK() As String
            Get
                Return Me._PhWORK
            End Get
            Set(ByVal Value As String)
                Me._PhWORK = Value
            End Set
        End Property

        ''' <summary>
        ''' Takes the first field of each CSV record, because CUST_HDR is the first column
        ''' GetEmptyDataTable declares.
        ''' </summary>
        Public Property CUST_HDR() As String
            Get
                Return Me._CUST_HDR
            End Get
            Set(ByVal Value As String)
                Me._CUST_HDR = Value
            End Set
        End Property

        Public Property COPH() As String
            Get
                Return Me._COPH
            End Get
            Set(ByVal Value As String)
                Me._COPH = Value
            End Set
        End Property

        Public Property OFFLINECUSTOMER() As String
            Get
                Return Me._OFFLINECUSTOMER
            End Get
            Set(ByVal Value As String)
                Me._OFFLINECUSTOMER = Value
            End Set
        End Property


        Public Property CUSTMOB() As String
            Get
                Return Me._CUSTMOB
            End Get
            Set(ByVal Value As String)
                Me._CUSTMOB = Value
            End Set
        End Property

        Public Property CUSTWEB() As String
            Get
                Return Me._CUSTWEB
            End Get
            Set(ByVal Value As String)
                Me._CUSTWEB = Value
            End Set
        End Property

        ''' <summary>
        ''' The SH properties form a second address block, read from the CSV columns SHNAME through
        ''' SHTEL, which follow CUSTWEB in the file layout.
        ''' </summary>
        Public Property SHNAME() As String
            Get
                Return Me._SHNAME
            End Get
            Set(ByVal Value As String)
                Me._SHNAME = Value
            End Set
        End Property

        Public Property SHATTENTION() As String
            Get
                Return Me._SHATTENTION
            End Get
            Set(ByVal Value As String)
                Me._SHATTENTION = Value
            End Set
        End Property

        Public Property SHADD() As String
            Get
                Return Me._SHADD
            End Get
            Set(ByVal Value As String)
                Me._SHADD = Value
            End Set
        End Property

        Public Property SHADD1() As String
            Get
                Return Me._SHADD1
            End Get
            Set(ByVal Value As String)
                Me._SHADD1 = Value
            End Set
        End Property

        Public Property SHADD2() As String
            Get
                Return Me._SHADD2
            End Get
            Set(ByVal Value As String)
                Me._SHADD2 = Value
            End Set
        End Property

        Public Property SHSUB() As String
            Get
                Return Me._SHSUB
            End Get
            Set(ByVal Value As String)
                Me._SHSUB = Value
            End Set
        End Property

        Public Property SHSTATE() As String
            Get
                Return Me._SHSTATE
            End Get
            Set(ByVal Value As String)
                Me._SHSTATE = Value
            End Set
        End Property

        Public Property SHPCODE() As String
            Get
                Return Me._SHPCODE
            End Get
            Set(ByVal Value As String)
                Me._SHPCODE = Value
            End Set
        End Property

        Public Property SHTEL() As String
            Get
                Return Me._SHTEL
            End Get
            Set(ByVal Value As String)
                Me._SHTEL = Value
            End Set
        End Property

        ''' <summary>
        ''' Held as the raw text of the file, and the same holds for OFFLINECUSTOMER and ONACCOUNT.
        ''' Nothing here converts these to a Boolean, so callers compare the strings themselves.
        ''' </summary>
        Public Property INACTIVE() As String
            Get
                Return Me._INACTIVE
            End Get
            Set(ByVal Value As String)
                Me._INACTIVE = Value
            End Set
        End Property

        Public Property CUSTRWDID() As String
            Get
                Return Me._CUSTRWDID
            End Get
            Set(ByVal Value As String)
                Me._CUSTRWDID = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored as the file's text rather than a Date, like UPDATEDDATE, so no date parsing
        ''' happens in this class and an ill-formed date does not stop the import here.
        ''' </summary>
        Public Property DATECREATED() As String
            Get
                Return Me._DATECREATED
            End Get
            Set(ByVal Value As String)
                Me._DATECREATED = Value
            End Set
        End Property

        Public Property JOBTITLE() As String
            Get
                Return Me._JOBTITLE
            End Get
            Set(ByVal Value As String)
                Me._JOBTITLE = Value
            End Set
        End Property

        Public Property COINDUSTRYTYPE() As String
            Get
                Return Me._COINDUSTRYTYPE
            End Get
            Set(ByVal Value As String)
                Me._COINDUSTRYTYPE = Value
            End Set
        End Property

        Public Property UPDATEDDATE() As String
            Get
                Return Me._UPDATEDDATE
            End Get
            Set(ByVal Value As String)
                Me._UPDATEDDATE = Value
            End Set
        End Property

        Public Property FULL_NAME() As String
            Get
                Return Me._FULL_NAME
            End Get
            Set(ByVal Value As String)
                Me._FULL_NAME = Value
            End Set
        End Property

        ''' <summary>
        ''' Last column of the layout: field 36, counting from 0.
        ''' </summary>
        Public Property ONACCOUNT() As String
            Get
                Return Me._ONACCOUNT
            End Get
            Set(ByVal Value As String)
                Me._ONACCOUNT = Value
            End Set
        End Property

        ''' <summary>
        ''' Builds one Customer per CSV row. An empty file gives an empty list, not Nothing.
        ''' </summary>
        Public Shared Function GetObjects(ByVal FileName As String) As Generic.List(Of Customer)
            Dim lstCustomers As New Generic.List(Of Customer)
            ' The whole file is read into the table before any Customer is built. A CSV error
            ' therefore propagates before the first object exists, and no partial list is
            ' returned.
            Dim dtCustomer As DataTable = GetDataTable(FileName)
            If dtCustomer.Rows.Count > 0 Then
                Dim drCustomer As DataRow
                Dim cust As Customer
                ' Rows are converted in table order, which is file order, so the list keeps the
                ' CSV's record sequence.
                For Each drCustomer In dtCustomer.Rows
                    cust = LoadObject(drCustomer)
                    If Not cust Is Nothing Then
                        lstCustomers.Add(cust)
                    End If
                Next
            End If
            Return lstCustomers
        End Function

        ''' <summary>
        ''' Each call builds a fresh table with the Customer layout, so records from separate files
        ''' never share rows. Callers that want raw rows instead of objects can use it directly.
        ''' </summary>
        Public Shared Function GetDataTable(ByVal FileName As String) As DataTable
            ' GetEmptyDataTable fixes both the column names LoadObject looks up and the field
            ' positions ReadCSV fills.
            Dim dt As DataTable = Customer.GetEmptyDataTable
            Return Controllers.ReadCSV("Customers", dt, FileName)
        End Function

        ''' <summary>
        ''' Column order is the CSV layout, because ReadCSV fills columns by position: field 0 goes
        ''' to CUST_HDR, field 1 to CODE, and so on. The names must also match the Customer property
        ''' names, ignoring case, for LoadObject.
        ''' </summary>
        Private Shared Function GetEmptyDataTable() As DataTable
            ' The table gets 37 columns, one per Customer property, with CustomerCode's data held
            ' under CODE, so LoadObject finds a column for every property it visits.
            Dim CustomersTable As New DataTable()
            CustomersTable.Columns.Add(New DataColumn("CUST_HDR"))
            ' Named CODE rather than CustomerCode, which is why LoadObject handles that one
            ' property separately.
            CustomersTable.Columns.Add(New DataColumn("CODE"))
            CustomersTable.Columns.Add(New DataColumn("TITLE"))
            CustomersTable.Columns.Add(New DataColumn("NAME"))
            CustomersTable.Columns.Add(New DataColumn("SURNAME"))
            CustomersTable.Columns.Add(New DataColumn("ADD"))
            CustomersTable.Columns.Add(New DataColumn("SUB"))
            CustomersTable.Columns.Add(New DataColumn("STATE"))
            CustomersTable.Columns.Add(New DataColumn("PCODE"))
            CustomersTable.Columns.Add(New DataColumn("PHHOME"))
            CustomersTable.Columns.Add(New DataColumn("PHWORK"))
            CustomersTable.Columns.Add(New DataColumn("CONAME"))
            CustomersTable.Columns.Add(New DataColumn("COPH"))
            CustomersTable.Columns.Add(New DataColumn("COFAX"))
            CustomersTable.Columns.Add(New DataColumn("COEMAIL"))
            CustomersTable.Columns.Add(New DataColumn("OFFLINECUSTOMER"))
            ' ADD2 is declared before ADD1, so field 16 of a record (counting from 0) fills Add2
            ' and field 17 fills Add1. Swapping these two lines swaps the addresses.
            CustomersTable.Columns.Add(New DataColumn("ADD2"))
            CustomersTable.Columns.Add(New DataColumn("ADD1"))
            CustomersTable.Columns.Add(New DataColumn("CUSTMOB"))
            CustomersTable.Columns.Add(New DataColumn("CUSTWEB"))
            CustomersTable.Columns.Add(New DataColumn("SHNAME"))
            CustomersTable.Columns.Add(New DataColumn("SHATTENTION"))
            CustomersTable.Columns.Add(New DataColumn("SHADD"))
            CustomersTable.Columns.Add(New DataColumn("SHADD1"))
            CustomersTable.Columns.Add(New DataColumn("SHADD2"))
            CustomersTable.Columns.Add(New DataColumn("SHSUB"))
            CustomersTable.Columns.Add(New DataColumn("SHSTATE"))
            CustomersTable.Columns.Add(New DataColumn("SHPCODE"))
            CustomersTable.Columns.Add(New DataColumn("SHTEL"))
            CustomersTable.Columns.Add(New DataColumn("INACTIVE"))
            CustomersTable.Columns.Add(New DataColumn("CUSTRWDID"))
            CustomersTable.Columns.Add(New DataColumn("DATECREATED"))
            CustomersTable.Columns.Add(New DataColumn("JOBTITLE"))
            CustomersTable.Columns.Add(New DataColumn("COINDUSTRYTYPE"))
            CustomersTable.Columns.Add(New DataColumn("UPDATEDDATE"))
            CustomersTable.Columns.Add(New DataColumn("FULL_NAME"))
            CustomersTable.Columns.Add(New DataColumn("ONACCOUNT"))
            ' Returned with no rows; ReadCSV adds one per record.
            Return CustomersTable

        End Function

        ''' <summary>
        ''' Copies each column into the public property of the same name through reflection. DataRow
        ''' looks up columns by name without regard to case, so property Add reads column ADD and
        ''' PhHOME reads PHHOME. A public property added to Customer without a matching column
        ''' throws ArgumentException here for every row.
        ''' </summary>
        Private Shared Function LoadObject(ByVal dr As DataRow) As Customer
            Dim custObj As Customer = New Customer
            ' GetProperties gives the public properties in no guaranteed order. That does no harm,
            ' because each property is set on its own from its own column.
            Dim propInfos() As Reflection.PropertyInfo = GetType(Customer).GetProperties()
            If Not propInfos Is Nothing AndAlso propInfos.Length > 0 Then
                For Each propInfo As System.Reflection.PropertyInfo In propInfos
                    ' ToLower makes the test case-insensitive. Only the CustomerCode property
                    ' matches; every other property looks up the column of its own name.
                    If propInfo.Name.ToLower = "customercode" Then
                        ' A DBNull code cell leaves CustomerCode as String.Empty rather than
                        ' failing the row.
                        If Not dr("CODE") Is System.DBNull.Value Then
                            ' The cell is a String, matching the property type, so SetValue
                            ' assigns it directly. For a record whose second field is C1001,
                            ' CustomerCode becomes C1001.
                            propInfo.SetValue(custObj, dr("CODE"), Nothing)
                        End If
                    Else
                        ' DBNull cells are skipped, so the property keeps its String.Empty
                        ' default.
                        If Not dr(propInfo.Name) Is System.DBNull.Value Then
                            ' For property PhWORK, dr("PhWORK") resolves to column PHWORK because
                            ' the name lookup ignores case. Every cell holds a String, so a
                            ' property of any other type would make SetValue throw
                            ' ArgumentException.
                            propInfo.SetValue(custObj, dr(propInfo.Name), Nothing)
                        End If
                    End If

                Next
            End If
            ' Returns a new Customer for every row, even one whose cells were all DBNull, in which
            ' case all its properties keep their defaults.
            Return custObj
        End Function
    End Class
#End Region

#Region "Payment"
    ''' <summary>
    ''' Root of a payments file: &lt;valsavex&gt; with repeated &lt;Payment&gt; children directly
    ''' under it and no wrapper element. Elements must be in no XML namespace.
    ''' </summary>
    <Serializable(), XmlRoot("valsavex", Namespace:="", IsNullable:=False)> _
Public Class Payments
        ''' <summary>
        ''' On a Payments created with New this is Nothing until a value is assigned.
        ''' </summary>
        Private _Payments() As Payment
        ''' <summary>
        ''' XmlElement flattens the array, so each Payment element sits directly under valsavex.
        ''' Without it the serializer would expect a PaymentCollection wrapper element around the
        ''' items.
        ''' </summary>
        <XmlElement("Payment")> _
        Public Property PaymentCollection() As Payment()
            Get
                Return Me._Payments
            End Get
            Set(ByVal Value As Payment())
                Me._Payments = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One payment. Child elements are matched to properties by exact, case-sensitive name.
    ''' Decimals must use XML number format with '.' as the separator, and Date must be an XML date
    ''' or dateTime value. Any other format fails the whole deserialization.
    ''' </summary>
    <Serializable(), XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class Payment
        ''' <summary>
        ''' Invoiceno and CustomerCode are plain strings. This class holds no reference to an
        ''' Invoice or Customer object and does not check that either exists.
        ''' </summary>
        Private _Invoiceno As String = String.Empty
        Private _CustomerCode As String = String.Empty
        Private _CustomerName As String = String.Empty
        ''' <summary>
        ''' An absent &lt;Date&gt; leaves Date.MinValue, and absent amounts leave 0, which cannot be
        ''' told apart from a real zero.
        ''' </summary>
        Private _Date As Date = Nothing
        ''' <summary>
        ''' Subtotal, GST and Total are three independent values; the class neither computes Total
        ''' nor checks that Subtotal plus GST equals it.
        ''' </summary>
        Private _Subtotal As Decimal = Nothing
        Private _GST As Decimal = Nothing
        Private _Total As Decimal = Nothing
        Private _Type As String = String.Empty
        Private _Location As String = String.Empty
        ''' <summary>
        ''' Location and LocationCode are held side by side as two strings; the class does not look
        ''' one up from the other.
        ''' </summary>
        Private _LocationCode As String = String.Empty
        ''' <summary>
        ''' Defaults to True when the file has no &lt;IsAutoApply&gt; element.
        ''' </summary>
        Private _IsAutoApply As Boolean = True
        ''' <summary>
        ''' Holds one applied-to transaction ID and one amount, not a list, so each Payment element
        ''' can describe only one applied-to transaction.
        ''' </summary>
        Private _AppliedToTxnTxnID As String = String.Empty
        Private _AppliedToTxnPaymentAmount As Decimal = Nothing
        ''' <summary>
        ''' TaxCode is a single value for the whole payment, not one per applied transaction.
        ''' </summary>
        Private _TaxCode As String = String.Empty

        Public Property Invoiceno() As String
            Get
                Return Me._Invoiceno
            End Get
            Set(ByVal Value As String)
                Me._Invoiceno = Value
            End Set
        End Property

        Public Property CustomerCode() As String
            Get
                Return Me._CustomerCode
            End Get
            Set(ByVal Value As String)
                Me._CustomerCode = Value
            End Set
        End Property

        Public Property CustomerName() As String
            Get
                Return Me._CustomerName
            End Get
            Set(ByVal Value As String)
                Me._CustomerName = Value
            End Set
        End Property

        ''' <summary>
        ''' The brackets escape the VB keyword; the XML element is still named Date.
        ''' </summary>
        Public Property [Date]() As Date
            Get
                Return Me._Date
            End Get
            Set(ByVal Value As Date)
                Me._Date = Value
            End Set
        End Property

        ''' <summary>
        ''' For example, 1000.50 loads as 1000.50, while 1,000.50 fails the whole file, since XML
        ''' decimals allow no group separator.
        ''' </summary>
        Public Property Subtotal() As Decimal
            Get
                Return Me._Subtotal
            End Get
            Set(ByVal Value As Decimal)
                Me._Subtotal = Value
            End Set
        End Property

        Public Property GST() As Decimal
            Get
                Return Me._GST
            End Get
            Set(ByVal Value As Decimal)
                Me._GST = Value
            End Set
        End Property

        Public Property Total() As Decimal
            Get
                Return Me._Total
            End Get
            Set(ByVal Value As Decimal)
                Me._Total = Value
            End Set
        End Property

        Public Property Type() As String
            Get
                Return Me._Type
            End Get
            Set(ByVal Value As String)
                Me._Type = Value
            End Set
        End Property

        Public Property Location() As String
            Get
                Return Me._Location
            End Get
            Set(ByVal Value As String)
                Me._Location = Value
            End Set
        End Property

        Public Property LocationCode() As String
            Get
                Return Me._LocationCode
            End Get
            Set(ByVal Value As String)
                Me._LocationCode = Value
            End Set
        End Property

        ''' <summary>
        ''' The element text must be one of true, false, 1 or 0, as XML writes booleans; True with a
        ''' capital T fails the whole deserialization.
        ''' </summary>
        Public Property IsAutoApply() As Boolean
            Get
                Return Me._IsAutoApply
            End Get
            Set(ByVal Value As Boolean)
                Me._IsAutoApply = Value
            End Set
        End Property

        Public Property AppliedToTxnTxnID() As String
            Get
                Return Me._AppliedToTxnTxnID
            End Get
            Set(ByVal Value As String)
                Me._AppliedToTxnTxnID = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored independently of Total, and nothing here compares the two, so a payment can apply
        ''' an amount that differs from its Total.
        ''' </summary>
        Public Property AppliedToTxnPaymentAmount() As Decimal
            Get
                Return Me._AppliedToTxnPaymentAmount
            End Get
            Set(ByVal Value As Decimal)
                Me._AppliedToTxnPaymentAmount = Value
            End Set
        End Property

        Public Property TaxCode() As String
            Get
                Return Me._TaxCode
            End Get
            Set(ByVal Value As String)
                Me._TaxCode = Value
            End Set
        End Property

    End Class
#End Region

#Region "Purchases"
    ''' <summary>
    ''' Root of a purchases file: &lt;valsavex&gt; with repeated &lt;Purchase&gt; children directly
    ''' under it.
    ''' </summary>
    <Serializable(), XmlRoot("valsavex", Namespace:="", IsNullable:=False)> _
    Public Class Purchases
        ''' <summary>
        ''' On a Purchases created with New this is Nothing until assigned.
        ''' </summary>
        Private purchaseField() As Purchase

        ''' <summary>
        ''' XmlElement lets each Purchase element sit directly under valsavex instead of inside a
        ''' PurchaseCollection wrapper.
        ''' </summary>
        <XmlElement("Purchase")> _
        Public Property PurchaseCollection() As Purchase()
            Get
                Return Me.purchaseField
            End Get
            Set(ByVal value As Purchase())
                Me.purchaseField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One purchase invoice. Its lines are the &lt;PurchaseAmts&gt; elements repeated directly
    ''' inside &lt;Purchase&gt;, with no wrapper.
    ''' </summary>
    <Serializable(), XmlRoot(Namespace:="", IsNullable:=False)> _
    Public Class Purchase

        ''' <summary>
        ''' Strings start as String.Empty, so a Purchase missing an element reads back an empty
        ''' string, unlike the uninitialised strings on PurchaseAmts.
        ''' </summary>
        Private invoicenoField As String = String.Empty

        Private supplierCodeField As String = String.Empty

        ''' <summary>
        ''' Purchase and each PurchaseAmts line carry their own SupplierCode, SupplierId, Location
        ''' and LocationCode. The classes keep each copy as read and never require them to agree.
        ''' </summary>
        Private supplierIdField As String = String.Empty

        ''' <summary>
        ''' An absent &lt;Date&gt; gives Date.MinValue, and an absent &lt;TotalPurch&gt; gives 0.
        ''' </summary>
        Private dateField As Date = Nothing

        Private locationField As String = String.Empty

        Private locationCodeField As String = String.Empty

        ''' <summary>
        ''' TotalPurch is kept as read; nothing here sums the Total of the PurchaseAmts lines or
        ''' compares the result with this value.
        ''' </summary>
        Private totalPurchField As Decimal = Nothing

        ''' <summary>
        ''' On a Purchase created with New this stays Nothing until assigned, so code that builds
        ''' purchases by hand must set it before iterating the lines.
        ''' </summary>
        Private purchaseAmtsField() As PurchaseAmts

        Public Property Invoiceno() As String
            Get
                Return Me.invoicenoField
            End Get
            Set(ByVal value As String)
                Me.invoicenoField = value
            End Set
        End Property

        Public Property SupplierCode() As String
            Get
                Return Me.supplierCodeField
            End Get
            Set(ByVal value As String)
                Me.supplierCodeField = value
            End Set
        End Property

        Public Property SupplierId() As String
            Get
                Return Me.supplierIdField
            End Get
            Set(ByVal value As String)
                Me.supplierIdField = value
            End Set
        End Property

        ''' <summary>
        ''' Escaped keyword; the element name is Date, parsed with the same XML rules as Payment's
        ''' Date.
        ''' </summary>
        Public Property [Date]() As Date
            Get
                Return Me.dateField
            End Get
            Set(ByVal value As Date)
                Me.dateField = value
            End Set
        End Property

        Public Property Location() As String
            Get
                Return Me.locationField
            End Get
            Set(ByVal value As String)
                Me.locationField = value
            End Set
        End Property

        Public Property LocationCode() As String
            Get
                Return Me.locationCodeField
            End Get
            Set(ByVal value As String)
                Me.locationCodeField = value
            End Set
        End Property

        ''' <summary>
        ''' A TotalPurch of 250.00 with lines totalling 240.00 still loads without error.
        ''' </summary>
        Public Property TotalPurch() As Decimal
            Get
                Return Me.totalPurchField
            End Get
            Set(ByVal value As Decimal)
                Me.totalPurchField = value
            End Set
        End Property

        ''' <summary>
        ''' Each PurchaseAmts element inside a Purchase becomes one entry, in document order.
        ''' </summary>
        <XmlElement("PurchaseAmts")> _
        Public Property PurchaseAmtsCollection() As PurchaseAmts()
            Get
                Return Me.purchaseAmtsField
            End Get
            Set(ByVal value As PurchaseAmts())
                Me.purchaseAmtsField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One purchase line, using the same exact-name and XML number rules as Payment.
    ''' </summary>
    <Serializable(), XmlRoot(Namespace:="", IsNullable:=False)> _
    Public Class PurchaseAmts

        ''' <summary>
        ''' These string fields have no initializer, so an absent element leaves Nothing instead of
        ''' "". TaxCode and TaxCodeId do default to "".
        ''' </summary>
        Private supplierCodeField As String

        Private supplierIdField As String

        Private invoiceTypeField As String

        Private locationField As String

        Private locationCodeField As String

        Private itemCodeField As String

        Private itemDescriptionField As String

        ''' <summary>
        ''' Subtotal, GST and Total are independent. For a line of 100.00 and 10.00, the class keeps
        ''' whatever Total the file states rather than deriving 110.00.
        ''' </summary>
        Private subtotalField As Decimal = Nothing

        Private gSTField As Decimal = Nothing

        Private totalField As Decimal = Nothing

        Private _taxCode As String = String.Empty

        Private _taxCodeId As String = String.Empty

        Public Property SupplierCode() As String
            Get
                Return Me.supplierCodeField
            End Get
            Set(ByVal value As String)
                Me.supplierCodeField = value
            End Set
        End Property

        Public Property SupplierId() As String
            Get
                Return Me.supplierIdField
            End Get
            Set(ByVal value As String)
                Me.supplierIdField = value
            End Set
        End Property

        ''' <summary>
        ''' Raw text from the file; nothing in this class restricts it to a set of values.
        ''' </summary>
        Public Property InvoiceType() As String
            Get
                Return Me.invoiceTypeField
            End Get
            Set(ByVal value As String)
                Me.invoiceTypeField = value
            End Set
        End Property

        Public Property Location() As String
            Get
                Return Me.locationField
            End Get
            Set(ByVal value As String)
                Me.locationField = value
            End Set
        End Property

        Public Property LocationCode() As String
            Get
                Return Me.locationCodeField
            End Get
            Set(ByVal value As String)
                Me.locationCodeField = value
            End Set
        End Property

        ''' <summary>
        ''' For a line with no ItemCode element this returns Nothing, so ItemCode.Trim() throws
        ''' NullReferenceException, while VB's = operator still treats Nothing as equal to an empty
        ''' string.
        ''' </summary>
        Public Property ItemCode() As String
            Get
                Return Me.itemCodeField
            End Get
            Set(ByVal value As String)
                Me.itemCodeField = value
            End Set
        End Property

        Public Property ItemDescription() As String
            Get
                Return Me.itemDescriptionField
            End Get
            Set(ByVal value As String)
                Me.itemDescriptionField = value
            End Set
        End Property

        Public Property Subtotal() As Decimal
            Get
                Return Me.subtotalField
            End Get
            Set(ByVal value As Decimal)
                Me.subtotalField = value
            End Set
        End Property

        Public Property GST() As Decimal
            Get
                Return Me.gSTField
            End Get
            Set(ByVal value As Decimal)
                Me.gSTField = value
            End Set
        End Property

        Public Property Total() As Decimal
            Get
                Return Me.totalField
            End Get
            Set(ByVal value As Decimal)
                Me.totalField = value
            End Set
        End Property

        Public Property TaxCode() As String
            Get
                Return Me._taxCode
            End Get
            Set(ByVal value As String)
                Me._taxCode = value
            End Set
        End Property

        ''' <summary>
        ''' Only purchase lines carry a TaxCodeId alongside TaxCode; Payment and InvoiceAmts hold
        ''' just TaxCode.
        ''' </summary>
        Public Property TaxCodeId() As String
            Get
                Return Me._taxCodeId
            End Get
            Set(ByVal value As String)
                Me._taxCodeId = value
            End Set
        End Property

    End Class
#End Region

End Namespace
