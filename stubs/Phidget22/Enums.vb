' Stand-in for the Phidget22 library: the enumerations that the plug-in names.

Public Enum ErrorCode
    Timeout = 3
    InvalidArgument = 4
    NotAttached = 5
End Enum

Public Enum DeviceID
    PN_1010_1013_1018_1019
    PN_1012
    PN_1014
    PN_1030
    PN_1031
    PN_1032
    PN_1061
    PN_1066
    RCC1000
    HUB0000
End Enum

Public Enum DeviceClass
    InterfaceKit
    LED
    AdvancedServo
    VINT
End Enum

Public Enum VoltageRatioSensorType
    VoltageRatio
    PN_1112
End Enum

Public Enum ServerType
    DeviceRemote
End Enum
