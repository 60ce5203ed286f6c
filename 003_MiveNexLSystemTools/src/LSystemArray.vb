' Holds LSystem definitions parsed from text in which each entry is a name followed by a
' brace-enclosed body. Load reads the file given to the constructor, or an embedded resource when
' none was given, and hands the text to Initialize. Initialize clears the list and rebuilds it
' from every regex match. Errors are reported through DebugOutput.Alert and are not thrown to the
' caller.
Imports MiveNex.Utilities
Imports System.Text.RegularExpressions
Imports System.IO

Public Class LSystemArray
    Inherits ArrayList

    Private m_Path As String

    Default Public Overloads Property Item(ByVal index As Integer) As LSystem
        Get
            Return CType(MyBase.Item(index), LSystem)
        End Get
        Set(ByVal Value As LSystem)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' The name may hold word characters, '-' and '.', and only spaces may come before '{'. The
    ''' body cannot contain braces, so nested blocks do not match. For "Koch { F+F }" the name is
    ''' "Koch" and the body is "F+F ".
    ''' </summary>
    Private Const LSystemText As String =
        "(?<LSystemName>[\w\-\.]+)[ ]*\{[ ]*(?<LSystemBody>[^{}]*)}"

    Private Shared reLSystemText As New Regex(
                LSystemText, RegexOptions.Compiled)

    Public Sub New()
        m_Path = ""
    End Sub

    Public Sub New(ByVal path As String)
        ' A missing file leaves the path empty, so Load falls back to the embedded resource.
        If CommonTools.FileExists(path) Then m_Path = path Else m_Path = ""
    End Sub

    Public Overloads Sub Load()
        If m_Path.Length = 0 Then
            LoadLSystemArray(Resource.GetResourceStream("BuiltIn LSystems.txt"))
        Else
            LoadLSystemArray()
        End If
    End Sub

    Private Overloads Sub Load(ByVal stream As Stream)
        LoadLSystemArray(stream)
    End Sub


    Private Sub LoadLSystemArray(Optional ByVal stream As Stream = Nothing)

        Dim streamReader As StreamReader = Nothing

        Try

            If stream Is Nothing Then
                If Not CommonTools.FileExists(m_Path) Then Throw New Exception("file does not exist")
                streamReader = New StreamReader(m_Path)
            Else
                streamReader = New StreamReader(stream)
            End If

            If Not Initialize(streamReader.ReadToEnd()) Then Throw New Exception("bad file format")

        Catch ex As Exception
            ' The error is swallowed after the alert. When loading from a stream, the path shown
            ' in the message is empty.
            DebugOutput.Alert(String.Format(
                "An error occurred while loading L-System file '{0}' ({1}).",
                m_Path, ex.Message))
        Finally
            If streamReader IsNot Nothing Then streamReader.Close()
        End Try

    End Sub

    Private Overloads Sub Save()
        Save(m_Path)
    End Sub

    Private Overloads Sub Save(ByVal path As String)

        Dim streamWriter As StreamWriter = Nothing

        Try

        Catch ex As Exception
            DebugOutput.Alert(
                String.Format(
                "An error occurred while saving LSystem file '{0}' ({1}).",
                path, ex.Message))
        Finally
            If streamWriter IsNot Nothing Then streamWriter.Close()
        End Try

    End Sub

    ''' <summary>
    ''' A linear search by Title that returns the first matching index, or -1 when nothing matches.
    ''' </summary>
    Public Function LookupLSystemIndex(ByVal lsys As LSystem) As Integer

        Dim i As Integer

        For i = 0 To Count - 1

            If lsys.Title = Me(i).Title Then
                Return i
            End If

        Next

        Return -1

    End Function

    Public Function Initialize(ByRef data As String) As Boolean

        Try

            'Convert content to canonical form
            Dim content As String
            content = CommonTools.StringReplace(data, vbTab, Space(4))
            ' Folding CRLF into LF before expanding every LF back to CRLF gives uniform line
            ' endings without doubling an existing CR.
            content = CommonTools.StringReplace(content, vbCrLf, vbLf)
            content = CommonTools.StringReplace(content, vbLf, vbCrLf)

            'Parse own content
            Dim lsysMatch As Match
            lsysMatch = reLSystemText.Match(content)
            ' The list is cleared before parsing, so text with no match leaves it empty and the
            ' function returns False.
            Me.Clear()
            While lsysMatch.Success
                Add(New LSystem(lsysMatch.Groups("LSystemName").Value, lsysMatch.Groups("LSystemBody").Value))
                lsysMatch = lsysMatch.NextMatch()
            End While

            'Check for validity
            Return Count > 0

        Catch ex As Exception
            ' After the alert the function ends without a Return, so it yields False.
            DebugOutput.Alert(
                String.Format(
                    "An error occurred while parsing L-System file '{0}' ({1}).",
                    m_Path, ex.Message))
        End Try

    End Function

    Private Shared m_BuiltInLSystems As LSystemArray
    Public Shared Function BuiltInLSystems() As LSystemArray
        ' The array is created and loaded on the first call, and the same instance is returned
        ' afterwards. If Examples.l is missing, it is loaded from the embedded resource.
        If m_BuiltInLSystems Is Nothing Then m_BuiltInLSystems = New LSystemArray(ProductInfo.MyFile("Examples.l")) : m_BuiltInLSystems.Load()
        Return m_BuiltInLSystems
    End Function

End Class
