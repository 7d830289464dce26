''' <summary>
''' Identifies the controls on the forms.
''' </summary>
''' <remarks></remarks>
Public Enum ControlID
    ''' <summary>
    ''' Numbering starts at 1, so an unset ControlID of 0 names no control.
    ''' </summary>
    BtnSync = 1
    BtnDwnldCls = 2
    BtnDwnldBatch = 3
    BtnCrdtl = 4
    BtnHide = 5
    BtnHelp = 6
    BtnCheckNow = 7
    BtnCheckLater = 8
End Enum
