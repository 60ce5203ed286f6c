' Declares an editor control for a single object. Reset receives the object and a read-only flag,
' and the editor exposes its hosted WinForms Control, size, instruction text and the edited
' object's Guid.
Imports System.Windows.Forms
Imports System.Drawing

Imports MiveNex.Utilities


Namespace MiveNex.FractalTools
  Public Interface IObjectControl
    Property Title() As String
    Sub Reset(ByVal obj As Object, ByVal isReadOnly As Boolean)
    Sub CodeView(ByVal enabled As Boolean)
    Sub UpdateData()
    Function Control() As Control
    Function ControlSize() As Drawing.Size
    Function Instructions() As RichTextBoxEx

    Function ObjectId() As Guid
    Function ObjectMatch(ByVal obj As Object) As Boolean
  End Interface

End Namespace
