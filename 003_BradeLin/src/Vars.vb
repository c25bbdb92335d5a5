''' <summary>
''' Holds program-wide state shared through a module: two flags, a pair of structures for data
''' exchanged with the plugin, and a log-level enumeration. The inbound structure carries switch
''' states as bytes and lever, flap, speed-brake and trim positions as doubles. The outbound one
''' carries lights, a solenoid and motor settings for each moving axis. Because these are
''' structures, any copy is a separate value, so changing a copy leaves the original untouched.
''' </summary>
Module Vars
    ''' <summary>
    ''' Starts False, so the plugin is not treated as alive until something sets this flag.
    ''' </summary>
    Public PluginAlive As Boolean = False
    Public IsRemote As Boolean = False

    'Structure to communicate with the Thrustquadrant
    Public Structure _TQ_STRUCT_FROM_PLUGIN
        'Switch Values
        Public ParkingBrake_Switch As Byte
        Public Fuel_Cutoff_1_Switch As Byte
        Public Fuel_Cutoff_2_Switch As Byte
        Public TOGA_Switch As Byte
        Public AT_Disc_Switch As Byte
        Public Horn_Cutout_Switch As Byte
        Public Stab_Trim_Main_Elec_Cutout_Switch As Byte
        Public Stab_Trim_Autopilot_Cutout_Switch As Byte
        'Sensor Values
        Public THR1_Position As Double
        Public THR2_Position As Double
        Public FLAP_position As Double
        Public SpeedBrake_Position As Double
        Public Trim_Motor_Encoder_Position As Double
        Public Trim_Servo_Position As Double
    End Structure

    ''' <summary>
    ''' Each motorised axis repeats the same block of fields: stall and target velocity, braking
    ''' strength, acceleration, rescale factor and a byte stall flag.
    ''' </summary>
    Public Structure _TQ_STRUCT_TO_PLUGIN
        Public Backlighting As Byte
        'ParkingBrake
        Public ParkingBrake_Light As Byte
        Public ParkingBrake_Solenoid As Byte
        'FuelCutoffs. 1&2 lever
        Public Fuel_Cutoff_1_Light As Byte
        Public Fuel_Cutoff_2_Light As Byte
        'Trim Servo
        Public Trim_Servo_Min_Position As Double
        Public Trim_Servo_Max_Position As Double
        ''' <summary>
        ''' Trim_Servo_Position also appears in the inbound structure, so this value is carried in
        ''' both directions.
        ''' </summary>
        Public Trim_Servo_Position As Double
        'THR 1 Lever
        Public THR1_Stall_Velocity As Double
        Public THR1_Target_Velocity As Double
        Public THR1_Target_Braking_Strength As Double
        Public THR1_Acceleration As Double
        Public THR1_Rescale_Factor As Double
        Public THR1_Motor_Stall_Event As Byte
        Public THR1_Sensor_Value_Change_Trigger As Double
        'THR 2 Lever
        Public THR2_Stall_Velocity As Double
        Public THR2_Target_Velocity As Double
        Public THR2_Target_Braking_Strength As Double
        Public THR2_Acceleration As Double
        Public THR2_Rescale_Factor As Double
        Public THR2_Motor_Stall_Event As Byte
        Public THR2_Sensor_Value_Change_Trigger As Double
        'SpeedBrake
        Public SpeedBrake_Stall_Velocity As Double
        Public SpeedBrake_Target_Velocity As Double
        Public SpeedBrake_Target_Braking_Strength As Double
        Public SpeedBrake_Acceleration As Double
        Public SpeedBrake_Rescale_Factor As Double
        Public SpeedBrake_Motor_Stall_Event As Byte
        Public SpeedBrake_Sensor_Value_Change_Trigger As Double
        'Trim
        Public Trim_Stall_Velocity As Double
        Public Trim_Target_Velocity As Double
        Public Trim_Target_Braking_Strength As Double
        Public Trim_Acceleration As Double
        Public Trim_Rescale_Factor As Double
        ''' <summary>
        ''' Trim has no change-trigger field, unlike the two levers and the speed brake, while Flaps
        ''' below has only a trigger.
        ''' </summary>
        Public Trim_Motor_Stall_Event As Byte
        'Flaps
        Public Flaps_Sensor_Value_Change_Trigger As Double
    End Structure

#Region "Logging"
    'Adding a logging mechanism
    'Right now category means IO
    Public Enum IO_LOG_LEVEL As Integer
        ''' <summary>
        ''' The values rise with severity from 0 to 2, so levels can be compared numerically.
        ''' </summary>
        MSG_INFO = 0
        MSG_WARNING = 1
        MSG_ERROR = 2
    End Enum
#End Region

End Module
