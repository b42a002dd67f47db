' Stand-in for LumenWorks.Framework.IO.Csv.CsvReader, which cannot be had here: only what ReadCSV calls.
' It hands the parsing on to Microsoft.VisualBasic.FileIO.TextFieldParser (comma separated, "" quoting,
' quoted fields may span lines, unquoted values trimmed, empty lines skipped).
Imports Microsoft.VisualBasic.FileIO

Namespace LumenWorks.Framework.IO.Csv

    Public Class CsvReader
        Private ReadOnly _parser As TextFieldParser
        Private ReadOnly _hasHeaders As Boolean
        Private _fields As String() = New String() {}
        Private _started As Boolean

        Public Sub New(ByVal reader As System.IO.TextReader, ByVal hasHeaders As Boolean)
            _parser = New TextFieldParser(reader)
            _parser.TextFieldType = FieldType.Delimited
            _parser.SetDelimiters(",")
            _parser.HasFieldsEnclosedInQuotes = True
            _parser.TrimWhiteSpace = True
            _hasHeaders = hasHeaders
        End Sub

        ''' <summary>Moves to the next record; False at the end of the data.</summary>
        Public Function ReadNextRecord() As Boolean
            If Not _started Then
                _started = True
                If _hasHeaders AndAlso Not _parser.EndOfData Then _parser.ReadFields()
            End If
            If _parser.EndOfData Then Return False
            _fields = _parser.ReadFields()
            Return True
        End Function

        Public ReadOnly Property FieldCount() As Integer
            Get
                Return _fields.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal field As Integer) As String
            Get
                Return _fields(field)
            End Get
        End Property
    End Class

End Namespace
