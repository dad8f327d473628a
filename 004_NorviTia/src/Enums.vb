''' <summary>The preset caption and icon of a StButton.</summary>
Public Enum ButtonStyle
    Yes
    no
    Cancel
    Save
    SaveAndNew
    Ok
    Close
    Upload
    NextStep
    Finish
    PreviousStep
End Enum

''' <summary>The buttons a msgboxxaml shows.</summary>
Public Enum IboxStyle
    OK
    OkCancel
    YesNo
End Enum
