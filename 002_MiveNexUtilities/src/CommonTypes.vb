''' <summary>
''' A property page hosted by an IPropertiesEditorContainer. Control returns the control to place
''' on the page, and ControlSize returns the size that control asks for.
''' </summary>
Public Interface IPropertiesEditor
  Sub UpdateData()
  Sub HandleCommand(ByVal command As CommandType)
  Function Control() As System.Windows.Forms.Control
  Function ControlSize() As System.Drawing.Size

  Enum CommandType
    Save
    RefreshPropertyPages
  End Enum
End Interface

Public Interface IPropertiesEditorContainer
  Enum ServiceRequestType
    UpdateChildren
    UpdateLabel
  End Enum

  Sub ServiceRequest(ByVal type As ServiceRequestType)
  Function CodeViewActive() As Boolean
End Interface

Public Interface IPropertiesEditorNode
  Function Label() As String
  Function Children() As IPropertiesEditorNode()
  Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor

  Function IsInstructionsEditor() As Boolean

  Function HelpPath() As String

  Sub ReleaseEditor(ByVal editor As IPropertiesEditor)
End Interface


''' <summary>
''' Reports the progress of one long task. Start names the task, Update passes percentDone, and
''' Finish ends it.
''' </summary>
Public Interface ITaskController
  Sub Start(ByVal task As String)
  Sub Update(ByVal percentDone As Double)
  Sub Yield()
  Sub Finish()
End Interface
