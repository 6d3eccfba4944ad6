''' <summary>
''' The frame's toolbar buttons, in the order of ToolBarRawData.Buttons and of the six images in
''' ImageList1; frmFrame compares these values to Buttons.IndexOf.
''' </summary>
Public Enum eToolBarButtonsForTheProject
    LARSearch = 0
    InstitutionSearch = 1
    Information = 2
    Print = 3
    Help = 4
    ExitApplication = 5
End Enum
