' Loads a text file holding several named data tables and keeps them as a typed list of DataTable
' objects. Load reads the whole file and hands it to Initialize, which normalizes tabs and line
' breaks and then uses a regular expression to cut out each 'Name { body }' block. Each block
' becomes an uncompiled DataTable carrying this list's column count and header flag. Failures are
' shown through Alert rather than thrown, so callers check Count to learn whether anything loaded.
Imports System.IO
Imports System.Text.RegularExpressions
Imports MiveNex.Utilities
Imports MiveNex.Utilities.CommonTools
Imports MiveNex.Utilities.DebugOutput
Imports MiveNex.Utilities.GlobalState

Namespace MiveNex.FractalTools

Public Class DataTableArray
    Inherits ArrayList

#Region " Private data "

    ''' <summary>
    ''' Name is a run of letters, digits, underscores, hyphens or apostrophes followed only by
    ''' spaces before '{'. The body runs to the next '}' and may span lines but cannot contain
    ''' braces. Example: 'Gold {1 2}' gives Name 'Gold' and Body '1 2', while a block with a line
    ''' break between its name and '{' is not matched.
    ''' </summary>
    Private Const DataTableText As String = "(?<Name>[A-Za-z_0-9\-']+)[ ]*\{[ ]*(?<Body>[^{}]*)}"
    ''' <summary>
    ''' Shared and compiled once for all instances.
    ''' </summary>
    Private Shared reDataTableText As Regex = New Regex(DataTableText, RegexOptions.Compiled)

#End Region

#Region " DataTable specification "

    Public Path As String
    Public Type As String
    Public Suffix As String
    ''' <summary>
    ''' Passed unchanged to every DataTable that Initialize creates.
    ''' </summary>
    Public Columns As Integer
    Public Header As Boolean

#End Region

#Region " Construction "

    Public Sub New(ByVal path As String, ByVal type As String, ByVal suffix As String, ByVal columns As Integer, ByVal header As Boolean)
        Me.Path = path
        Me.Type = type
        Me.Suffix = suffix
        Me.Columns = columns
        Me.Header = header
    End Sub

#End Region

#Region " Load/save data definitions "

    ' Load
    Public Overloads Sub Load()
        LoadData()
    End Sub
    Private Sub LoadData()
        Dim reader As StreamReader = Nothing
        Dim data As String = Nothing

        ' Check for errors
        If String.IsNullOrEmpty(Path) Then
            ' Nothing is read and the list keeps whatever it held before.
            Alert("An error occurred while loading data file (path is not set).")
            Exit Sub
        End If

        ' Load data file
        Try
            ' Make sure file exists
            If Not CommonTools.FileExists(Path) Then
                ' Errors raised before Initialize runs leave the existing entries in place, since
                ' only Initialize clears the list.
                Throw New Exception("file does not exist")
            End If

            ' Read entire file
            reader = New StreamReader(Path)
            data = reader.ReadToEnd

            ' Check for no data
            If String.IsNullOrEmpty(data) Then
                Throw New Exception("file is empty")
            End If

            ' Extract data from data file
            If Not Initialize(data) Then
                Throw New Exception("bad file format")
            End If

        Catch exc As Exception
            Alert("An error occurred while loading data file '" & Path & "' (" & exc.Message & ").")
            Exit Sub

        Finally
            ' Closes the reader on every path, including after an alert.
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            End If
        End Try
    End Sub

    ' Save
    Private Overloads Sub Save()
        Save(Path)
    End Sub
    Private Overloads Sub Save(ByVal path As String)
        Dim writer As StreamWriter = Nothing

        Try
        Catch exc As Exception
            Alert("An error occurred while saving data file '" & path & "' (" & exc.Message & ").")
            Exit Sub

        Finally
            If writer IsNot Nothing Then
                writer.Close()
                writer = Nothing
            End If
        End Try
    End Sub

#End Region

#Region " DataTableArray management "

    ' Item access
    Default Public Property Item(ByVal index As Integer) As DataTable
        Get
            Return CType(MyBase.Item(index), DataTable)
        End Get
        Set(ByVal Value As DataTable)
            MyBase.Item(index) = Value
        End Set
    End Property
    Public Function LookupDataTableIndex(ByVal obj As DataTable) As Integer
        Dim i As Integer

        For i = 0 To Me.Count - 1
            ' Matches by Title alone and returns the first equal entry, or -1; the editor uses
            ' this to select the current table in its list.
            If obj.Title = Me.Item(i).Title Then
                Return i
            End If
        Next
        Return -1
    End Function

#End Region

#Region " Initialization "

    Private Function Initialize(ByRef data As String) As Boolean
        Try
            ' Convert tabs to four spaces and all newlines to just \r\n
            Dim text As String = StringReplace(data, vbTab, "    ")
            ' Converting CRLF to LF and then every LF to CRLF gives uniform CRLF breaks without
            ' doubling any CR; 'a\r\nb\nc' becomes 'a\r\nb\r\nc'.
            text = StringReplace(text, vbCrLf, vbLf)
            text = StringReplace(text, vbLf, vbCrLf)

            ' Extract and compile each DataTable
            Dim match As Match = reDataTableText.Match(text)
            ' The list is cleared only once the text is ready, so afterwards it holds exactly the
            ' blocks of this file.
            Clear()
            While match.Success
                Add(New DataTable(match.Groups("Name").Value, match.Groups("Body").Value, Columns, Header))
                match = match.NextMatch
            End While

            ' Return status
            Return (Not Count = 0)

        Catch exc As Exception
            ' Returns False after this alert, which LoadData then reports a second time as a bad
            ' file format; False is also returned when no block matched.
            Alert("An error occurred while parsing data file '" & Path & "' (" & exc.Message & ").")
        End Try

        ' Whoops
        Return False
    End Function

#End Region

End Class

End Namespace
