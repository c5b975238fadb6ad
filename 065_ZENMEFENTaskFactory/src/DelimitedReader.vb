Imports System.IO
Imports System.Text

''' <summary>
''' Reads delimited text (such as the CSV results of a Salesforce bulk job) record by record.
''' Fields may be quoted; a quoted field may hold the delimiter, line breaks and doubled quotes.
''' With hasHeaders the first record is read as the header row.
''' </summary>
Public Class DelimitedReader
    Implements IDisposable

    Private ReadOnly _reader As TextReader
    Private ReadOnly _delimiter As Char
    Private ReadOnly _hasHeaders As Boolean
    Private _headers As String()
    Private _fields As String() = New String() {}

    Public Sub New(ByVal reader As TextReader, ByVal hasHeaders As Boolean, ByVal delimiter As Char)
        If reader Is Nothing Then Throw New ArgumentNullException("reader")
        _reader = reader
        _hasHeaders = hasHeaders
        _delimiter = delimiter
    End Sub

    Public ReadOnly Property FieldCount As Integer
        Get
            Return _fields.Length
        End Get
    End Property

    ''' <summary>The header names, once the first record has been read (empty without headers).</summary>
    Public Function GetFieldHeaders() As String()
        Return If(_headers, New String() {})
    End Function

    ''' <summary>The field at that index in the current record.</summary>
    Default Public ReadOnly Property Item(ByVal field As Integer) As String
        Get
            If field < 0 OrElse field >= _fields.Length Then
                Throw New ArgumentOutOfRangeException("field", field, "The record has " & _fields.Length & " fields.")
            End If
            Return _fields(field)
        End Get
    End Property

    ''' <summary>Moves to the next record; False at the end of the text.</summary>
    Public Function ReadNextRecord() As Boolean
        If _hasHeaders AndAlso _headers Is Nothing Then
            Dim header As String() = ReadRecord()
            If header Is Nothing Then Return False
            _headers = header
        End If
        Dim record As String() = ReadRecord()
        If record Is Nothing Then Return False
        _fields = record
        Return True
    End Function

    Private Function ReadRecord() As String()
        Dim line As String = _reader.ReadLine()
        ' Blank lines between records are skipped.
        While line IsNot Nothing AndAlso line.Length = 0
            line = _reader.ReadLine()
        End While
        If line Is Nothing Then Return Nothing

        Dim fields As New List(Of String)
        Dim field As New StringBuilder()
        Dim inQuotes As Boolean = False
        Dim i As Integer = 0
        Do
            If i >= line.Length Then
                If inQuotes Then
                    ' A quoted field goes on over the line break.
                    Dim nextLine As String = _reader.ReadLine()
                    If nextLine Is Nothing Then Exit Do
                    field.Append(Environment.NewLine)
                    line = nextLine
                    i = 0
                    Continue Do
                End If
                Exit Do
            End If
            Dim c As Char = line(i)
            If inQuotes Then
                If c = """"c Then
                    If i + 1 < line.Length AndAlso line(i + 1) = """"c Then
                        field.Append(""""c)
                        i += 1
                    Else
                        inQuotes = False
                    End If
                Else
                    field.Append(c)
                End If
            ElseIf c = """"c AndAlso field.Length = 0 Then
                inQuotes = True
            ElseIf c = _delimiter Then
                fields.Add(field.ToString())
                field.Clear()
            Else
                field.Append(c)
            End If
            i += 1
        Loop
        fields.Add(field.ToString())
        Return fields.ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _reader.Dispose()
    End Sub
End Class
