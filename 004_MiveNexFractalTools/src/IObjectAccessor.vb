' Declares a contract for managing a store of objects. It exposes user and built-in object lists,
' a clipboard, and the creation of new objects with matching editor controls. It also reads and
' resets each object's Guid and title, and saves objects to a file.
Imports System.Collections.Generic
Imports System.Windows.Forms

Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
  Public Interface IObjectAccessor
    Event ObjectsSaved()
    Function Clipboard() As ObjectClipboard

    Function Objects() As ArrayList
    Function BuiltInObjects() As ArrayList

    Function CreateObject() As Object
    Function CreateControl() As IObjectControl
    Function ObjectId(ByVal obj As Object) As Guid
    Function ObjectTitle(ByVal obj As Object) As String
    Function Path() As String
    Function Name() As String
    Sub ResetObjectId(ByVal obj As Object)
    Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String)
    Sub ResetObjects(ByVal objs As ICollection)
    Sub SaveToFile()
    ''' <summary>
    ''' Overload taking an explicit path and collection instead of the implementer's own path and
    ''' list.
    ''' </summary>
    Sub SaveToFile(ByVal path As String, ByVal objs As ICollection)
  End Interface


End Namespace
