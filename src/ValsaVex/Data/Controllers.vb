' Loads data files into objects. GetValsaVexDataObject reads an XML file as text and deserializes
' it with XmlSerializer into whatever type the caller names, returning it as Object for the caller
' to cast. ReadCSV appends the records of a CSV file to a DataTable whose columns the caller has
' already defined.
Imports System.IO
Imports System.Xml.Serialization

Namespace ValsaVex.Data
Public Class Controllers
    Public Shared Function GetValsaVexDataObject(ByVal File As String, ByVal DataType As System.Type) As Object
        Dim Data As String = String.Empty
        Dim MemoryData As Stream
        Dim sr As New StreamReader(File)
        Data = sr.ReadToEnd()
        sr.Close()
        ' Read as UTF-8 and encoded back to UTF-8, so the XML is parsed from the file's own bytes.
        MemoryData = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Data))
        Return ConverXMLTOObjects(MemoryData, DataType)
    End Function

    Private Shared Function ConverXMLTOObjects(ByVal FileData As Stream, ByVal DataType As System.Type) As Object
        Dim objXml As New XmlSerializer(DataType)
        Return objXml.Deserialize(FileData)
    End Function

    '---11/06/2017---
    ' add new Method read from CSV and insert data into DataTable
    '---------------------------------------------------------------------------
    'Print data into table from CSV 
    '---------------------------------------------------------------------------
    public shared function ReadCSV( ByVal TableName As String, ByVal dt as System.Data.DataTable, ByVal fileName As String) As DataTable
        Dim sr As StreamReader = New StreamReader(fileName)
        Try
            ' False tells the reader there is no header row, so the first line is loaded as data.
            ' Fields go into columns by position, 0 through FieldCount - 2, so the last field of
            ' each record is not copied and dt needs at least FieldCount - 1 columns.
            Dim Reader As New LumenWorks.Framework.IO.Csv.CsvReader(sr, False)
            Dim i As Integer = 0
            Do While Reader.ReadNextRecord()
                Dim dr As DataRow = dt.NewRow()
                For j As Short = 0 To Reader.FieldCount - 2 Step 1
                    dr(j) = FileUtility.RemoveNonAsciiChars(Reader(j))
                Next
                dt.Rows.Add(dr)
                i += 1
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            sr.Close()
        End Try
        Return dt
    End Function
End Class
End Namespace
