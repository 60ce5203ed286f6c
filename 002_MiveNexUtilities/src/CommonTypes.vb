''' <summary>
''' Declares the contracts that connect a host to its property editors. An IPropertiesEditorNode
''' forms a tree through Label and Children, builds an IPropertiesEditor for a given
''' IPropertiesEditorContainer, and takes it back through ReleaseEditor. The editor supplies its
''' control and preferred size and responds to commands, while the container accepts service
''' requests. Each command enum maps many names onto just two values, so a handler can only tell
''' those two apart. ITaskController separately reports progress of a named task.
''' </summary>
Public Interface IPropertiesEditor
  Sub UpdateData()
  Sub HandleCommand(ByVal command As CommandType)
  Function Control() As System.Windows.Forms.Control
  Function ControlSize() As System.Drawing.Size

  ''' <summary>
  ''' Save is 0 and RefreshPropertyPages is 1; the two SaveX names equal 0 and the other four
  ''' aliases equal 1.
  ''' </summary>
  Enum CommandType
    Save
    RefreshPropertyPages
    SaveProgram = Save
    SaveConfiguration = Save
    Refresh = RefreshPropertyPages
    Reset = RefreshPropertyPages
    ResetProperties = RefreshPropertyPages
    Restore = RefreshPropertyPages
  End Enum
End Interface

Public Interface IPropertiesEditorContainer
  ''' <summary>
  ''' Editors name the same two requests in their own words; each alias shares the value of the
  ''' request it stands for.
  ''' </summary>
  Enum ServiceRequestType
    UpdateChildren
    UpdateLabel
    ResetChildren = UpdateChildren
    RefreshChildren = UpdateChildren
    InvalidateChildren = UpdateChildren
    UpdateNodeChildren = UpdateChildren
    UpdateChildEditor = UpdateChildren
    UpdateChildLabels = UpdateChildren
    ChildVariableChanged = UpdateChildren
    UpdateProperties = UpdateChildren
    UpdateContainer = UpdateChildren
    UpdateDisplay = UpdateChildren
    UpdateForDisplay = UpdateChildren
    FractalChanged = UpdateChildren
    ImageDataChanged = UpdateChildren
    Resize = UpdateChildren
    View = UpdateChildren
    ChangeLabel = UpdateLabel
    RefreshLabel = UpdateLabel
    UpdateNodeLabel = UpdateLabel
    VariableChanged = UpdateLabel
    UpdateLayers = UpdateLabel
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


Public Interface ITaskController
  Sub Start(ByVal task As String)
  Sub Update(ByVal percentDone As Double)
  Sub Yield()
  Sub Finish()
End Interface
