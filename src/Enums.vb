''' <summary>
''' Picture numbers passed with a feedback text (ShowFeedback ImageNo) while copper is modelled; they
''' index the caller's feedback image list beside the literal numbers used elsewhere (0, 7, 8, 13-16).
''' </summary>
Public Enum eFeedback As Integer
    ePercentProgress = 17
    eTickered = 18
    eTickeredInfo = 19
End Enum

''' <summary>
''' Picture numbers of SendFeedback: Err is the error picture (the literal 7 elsewhere).
''' </summary>
Public Enum enumPictures As Integer
    Err = 7
End Enum

''' <summary>
''' Assembly alignment codes stored as "CW_Orientation": the board normal along Z, Y or X, and the
''' same seen from the other side (4 to 6). 0 is not defined.
''' </summary>
Public Enum eASSYAlignment As Byte
    eBOARDALIGNZ = 1
    eBOARDALIGNY = 2
    eBOARDALIGNX = 3
    eBOARDALIGNZFLIPPED = 4
    eBOARDALIGNYFLIPPED = 5
    eBOARDALIGNXFLIPPED = 6
End Enum

''' <summary>
''' The alignment written when none is known (GetCurrentAssyAlignment then gives 0).
''' </summary>
Public Enum assyAlignmentUDF As Byte
    NotDefined = 0
End Enum

''' <summary>
''' Which two component axes lie flat on the board and the side the third points to (N: the
''' normal). Values are the projection orientations 1 to 6 of LineSegmentFromSwCurve; 0 is tilted.
''' </summary>
Public Enum swCompOrientation As Byte
    swComp_X_Y_N = 1
    swComp_X_Z_N = 2
    swComp_Y_Z_N = 3
    swComp_X_N_Y = 4
    swComp_X_N_Z = 5
    swComp_Y_N_Z = 6
End Enum

''' <summary>
''' clsBaseComponent.Orientation beyond the six board orientations (1 to 6): Cabinet places the
''' component by its own coordinate system.
''' </summary>
Public Enum enmOrientation As Integer
    Cabinet = 7
End Enum

''' <summary>
''' The attribute format flag (clsSWFunc.AttributeType): Nothing while no attribute definition is found.
''' </summary>
Public Enum swAttributeType_e As Byte
    [Nothing] = 0
End Enum
