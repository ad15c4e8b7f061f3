'***** Class member enum
Public Enum EnumStructures
    ''' <summary>
    ''' Values are numbered from zero in declaration order, so inserting or reordering members
    ''' changes every later value.
    ''' </summary>
    IfInstruction
    ElseInstruction
    ForInstruction
    WhileInstruction
    SwitchInstruction
    CaseInstruction
    ForeachInstruction
    FunctionInstruction
    SubInstruction
    MainInstruction
    GlobalsInstructions
    FormInstructions
    WhenInstructions
    WhenPropertyInstructions
    TryInstructions
    CatchInstructions
    FinallyInstructions
    ReadOnlyInstructions
    PollingInstructrions
    CheckInstructions
End Enum

'***** Rule type enum
Public Enum RuleType
    Found 'Found - Trovato
    NotFound 'Not Found - Non trovato
    Expression 'Expression rule - formula
End Enum

'***** Field kind enum: what ClsFormProcessor builds for a field
Public Enum ObjectType
    IsATextBox
    IsAObject
    IsALed
    IsASwitch
    IsALabel
    IsAButton
    IsDataGridView
    IsCellOfDataGridView
    IsAReport
    IsAProgressbar
    IsATreeView
    IsAPictureBox
    IsATimer
    IsAListView
    IsATCPServer
    IsATCPClient
    IaAJobQueue
End Enum
