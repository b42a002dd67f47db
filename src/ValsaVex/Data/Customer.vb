' Holds one customer record and builds customers from a CSV file. GetObjects asks GetDataTable for
' a table, which takes the fixed column layout from GetEmptyDataTable and has Controllers.ReadCSV
' fill it by position. LoadObject then turns each row into a Customer by matching property names
' to column names through reflection. The same class also maps the Customer element nested inside
' an Invoice in the XML sales data.
Imports System.Xml.Serialization
Imports System.Collections.Generic

Namespace ValsaVex.Data
<Serializable()>
<XmlRootAttribute(Namespace:="", IsNullable:=False)>
Public Class Customer
    ''' <summary>
    ''' No column has this property's name, so LoadObject fills it from the CODE column. Every other
    ''' property needs a column whose name matches ignoring case (Add to ADD, [Sub] to SUB), or
    ''' LoadObject throws.
    ''' </summary>
    Public Property CustomerCode As String = String.Empty

    Public Property Add As String = String.Empty
    Public Property Add1 As String = String.Empty
    Public Property Add2 As String = String.Empty
    Public Property CoEmail As String = String.Empty
    Public Property CoFax As String = String.Empty
    Public Property CoName As String = String.Empty
    Public Property PhHOME As String = String.Empty
    Public Property Name As String = String.Empty
    Public Property PCODE As String = String.Empty
    Public Property STATE As String = String.Empty
    Public Property [Sub] As String = String.Empty
    Public Property Surname As String = String.Empty
    Public Property Title As String = String.Empty
    Public Property PhWORK As String = String.Empty
    Public Property CUST_HDR As String = String.Empty
    Public Property COPH As String = String.Empty
    Public Property OFFLINECUSTOMER As String = String.Empty
    Public Property CUSTMOB As String = String.Empty
    Public Property CUSTWEB As String = String.Empty
    Public Property SHNAME As String = String.Empty
    Public Property SHATTENTION As String = String.Empty
    Public Property SHADD As String = String.Empty
    Public Property SHADD1 As String = String.Empty
    Public Property SHADD2 As String = String.Empty
    Public Property SHSUB As String = String.Empty
    Public Property SHSTATE As String = String.Empty
    Public Property SHPCODE As String = String.Empty
    Public Property SHTEL As String = String.Empty
    Public Property INACTIVE As String = String.Empty
    Public Property CUSTRWDID As String = String.Empty
    Public Property DATECREATED As String = String.Empty
    Public Property JOBTITLE As String = String.Empty
    Public Property COINDUSTRYTYPE As String = String.Empty
    Public Property UPDATEDDATE As String = String.Empty
    Public Property FULL_NAME As String = String.Empty
    Public Property ONACCOUNT As String = String.Empty

    ''' <summary>
    ''' Returns an empty list, not Nothing, when the file has no records; an exception from ReadCSV
    ''' reaches the caller.
    ''' </summary>
    Public Shared Function GetObjects(ByVal FileName As String) As List(Of Customer)
        Dim returnList As New List(Of Customer)
        Dim returnData As Customer
        Dim dt As DataTable = Customer.GetDataTable(FileName)

        If (dt.Rows.Count > 0) Then
            For Each dr As DataRow In dt.Rows
                returnData = LoadObject(dr)
                If Not returnData Is Nothing Then returnList.Add(returnData)
            Next
        End If
        Return returnList
    End Function

    Public Shared Function GetDataTable(ByVal FileName As String) As DataTable
        Dim dt As DataTable = Customer.GetEmptyDataTable()
        Return Controllers.ReadCSV("Customers", dt, FileName)
    End Function


    ''' <summary>
    ''' Column order is the CSV field order because ReadCSV writes by index: field 0 lands in
    ''' CUST_HDR, field 1 in CODE, and so on. The 37 columns match the 37 properties. The columns
    ''' are untyped, so each cell holds a string or DBNull.
    ''' </summary>
    Private Shared Function GetEmptyDataTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("CUST_HDR"))
        dt.Columns.Add(New DataColumn("CODE"))
        dt.Columns.Add(New DataColumn("TITLE"))
        dt.Columns.Add(New DataColumn("NAME"))
        dt.Columns.Add(New DataColumn("SURNAME"))
        dt.Columns.Add(New DataColumn("ADD"))
        dt.Columns.Add(New DataColumn("SUB"))
        dt.Columns.Add(New DataColumn("STATE"))
        dt.Columns.Add(New DataColumn("PCODE"))
        dt.Columns.Add(New DataColumn("PHHOME"))
        dt.Columns.Add(New DataColumn("PHWORK"))
        dt.Columns.Add(New DataColumn("CONAME"))
        dt.Columns.Add(New DataColumn("COPH"))
        dt.Columns.Add(New DataColumn("COFAX"))
        dt.Columns.Add(New DataColumn("COEMAIL"))
        dt.Columns.Add(New DataColumn("OFFLINECUSTOMER"))
        dt.Columns.Add(New DataColumn("ADD2"))
        dt.Columns.Add(New DataColumn("ADD1"))
        dt.Columns.Add(New DataColumn("CUSTMOB"))
        dt.Columns.Add(New DataColumn("CUSTWEB"))
        dt.Columns.Add(New DataColumn("SHNAME"))
        dt.Columns.Add(New DataColumn("SHATTENTION"))
        dt.Columns.Add(New DataColumn("SHADD"))
        dt.Columns.Add(New DataColumn("SHADD1"))
        dt.Columns.Add(New DataColumn("SHADD2"))
        dt.Columns.Add(New DataColumn("SHSUB"))
        dt.Columns.Add(New DataColumn("SHSTATE"))
        dt.Columns.Add(New DataColumn("SHPCODE"))
        dt.Columns.Add(New DataColumn("SHTEL"))
        dt.Columns.Add(New DataColumn("INACTIVE"))
        dt.Columns.Add(New DataColumn("CUSTRWDID"))
        dt.Columns.Add(New DataColumn("DATECREATED"))
        dt.Columns.Add(New DataColumn("JOBTITLE"))
        dt.Columns.Add(New DataColumn("COINDUSTRYTYPE"))
        dt.Columns.Add(New DataColumn("UPDATEDDATE"))
        dt.Columns.Add(New DataColumn("FULL_NAME"))
        dt.Columns.Add(New DataColumn("ONACCOUNT"))
        Return dt
    End Function


    ''' <summary>
    ''' Walks every public property of Customer and copies the cell whose column matches its name.
    ''' The lookup ignores case when there is no exact match, so PhHOME reads PHHOME. DBNull cells,
    ''' such as a column past the fields ReadCSV copied, are skipped, so the property keeps its
    ''' String.Empty default.
    ''' </summary>
    Private Shared Function LoadObject(ByVal dr As DataRow) As Customer
        Dim returnData As New Customer
        Dim propInfos() As Reflection.PropertyInfo = GetType(Customer).GetProperties()

        If Not propInfos Is Nothing AndAlso propInfos.Length > 0 Then
            For Each propInfo As Reflection.PropertyInfo In propInfos
                If propInfo.Name.ToLower() = "customercode" Then
                    ' A row with CODE = "C001" gives CustomerCode "C001"; the Else branch handles
                    ' every other property by its own name.
                    If dr("CODE") IsNot DBNull.Value Then propInfo.SetValue(returnData, dr("CODE"), Nothing)
                Else
                    If dr(propInfo.Name) IsNot DBNull.Value Then propInfo.SetValue(returnData, dr(propInfo.Name), Nothing)
                End If

            Next

        End If

        Return returnData
    End Function

End Class
End Namespace
