Module Vars
    Public Enum IO_LOG_LEVEL
        MSG_INFO
        MSG_WARNING
        MSG_ERROR
    End Enum
    ''' <summary>
    ''' Codes start at 1 and all fit in a byte. The trailing comments give each value in hex.
    ''' Renumbering changes the code seen by anything that stores or compares these values.
    ''' </summary>
    Public Enum IO_MSG_EVENT
        EVENT_THR1_Motor_Stall = 1 '01
        EVENT_THR2_Motor_Stall = 2 '02
        EVENT_SpeedBrake_Motor_Stall = 3 '03
        EVENT_Trimwheel_Motor_Stall = 4  '04
        EVENT_Trimwheel_Motor_PositionChange = 5 '05
        EVENT_THR1_Motor_Attach = 6 '06
        EVENT_THR1_Motor_Detach = 7 '07
        EVENT_THR2_Motor_Attach = 8 '08
        EVENT_THR2_Motor_Detach = 9 '09
        EVENT_SpeedBrake_Motor_Attach = 10 '0A
        EVENT_SpeedBrake_Motor_Detach = 11 '0B
        EVENT_Trimwheel_Motor_Attach = 12 '0C
        EVENT_Trimwheel_Motor_Detach = 13 '0D
        EVENT_Trimwheel_Motor_Error = 14 '0E
    End Enum

    ''' <summary>
    ''' Structures are value types, so copying one copies every field. Edit the module-level
    ''' instance directly, or write a modified copy back, or the change is lost.
    ''' </summary>
    Structure _TQ_STRUCT_FROM_PLUGIN

        Public ParkingBrake_Switch As Byte 'Switch
        Public Fuel_Cutoff_1_Switch As Byte 'Switch
        Public Fuel_Cutoff_2_Switch As Byte 'Switch

        Public TOGA_Switch As Byte 'Switch
        Public AT_Disc_Switch As Byte 'Switch
        Public Horn_Cutout_Switch As Byte 'Switch

        Public Stab_Trim_Main_Elec_Cutout_Switch As Byte 'Switch
        Public Stab_Trim_Autopilot_Cutout_Switch As Byte 'Switch

        Public THR1_Position As Double 'Sensor
        Public THR2_Position As Double 'Sensor
        Public FLAP_position As Double
        Public SpeedBrake_Position As Double 'Sensor
        Public Trim_Motor_Encoder_Position As Double 'Sensor
        Public Trim_Servo_Position As Double 'Sensor

    End Structure
    Structure _TQ_STRUCT_TO_PLUGIN
        Public Backlighting As Byte  'control
        Public ParkingBrake_Light As Byte 'Control
        Public ParkingBrake_Solenoid As Byte 'Control
        Public Fuel_Cutoff_1_Light As Byte 'Digital output
        Public Fuel_Cutoff_2_Light As Byte  'Digital output
        Public Trim_Servo_Min_Position As Double
        Public Trim_Servo_Max_Position As Double
        Public Trim_Servo_Position As Double

        Public THR1_Stall_Velocity As Double 'Sensor
        Public THR1_Target_Velocity As Double 'Analog output
        Public THR1_Target_Braking_Strength As Double ' Analog output  1
        Public THR1_Acceleration As Double 'Analog output
        Public THR1_Rescale_Factor As Double 'Factor To rescale THR1 output
        Public THR1_Motor_Stall_Event As Byte
        Public THR1_Sensor_Value_Change_Trigger As Double
        Public THR2_Stall_Velocity As Double 'Sensor
        Public THR2_Target_Velocity As Double 'Analog output
        Public THR2_Target_Braking_Strength As Double
        Public THR2_Acceleration As Double 'Analog output
        Public THR2_Rescale_Factor As Double 'Factor To rescale THR2 output
        Public THR2_Motor_Stall_Event As Byte 'analog output
        Public THR2_Sensor_Value_Change_Trigger As Double
        Public SpeedBrake_Stall_Velocity As Double 'Analog output
        Public SpeedBrake_Target_Velocity As Double 'Analog output
        Public SpeedBrake_Target_Braking_Strength As Double 'Analog output
        Public SpeedBrake_Acceleration As Double 'Analog output
        Public SpeedBrake_Rescale_Factor As Double 'Factor to rescale SpeedBrake Output
        Public SpeedBrake_Motor_Stall_Event As Byte
        Public SpeedBrake_Sensor_Value_Change_Trigger As Double
        Public Trim_Stall_Velocity As Double 'Analog output  we need 2 decimals
        Public Trim_Target_Velocity As Double 'Analog output
        Public Trim_Target_Braking_Strength As Double 'Analog output
        Public Trim_Acceleration As Double 'Analog output
        Public Trim_Rescale_Factor As Double 'Factor to rescale Trim output
        Public Trim_Motor_Stall_Event As Byte
        Public Flaps_Sensor_Value_Change_Trigger As Double


    End Structure

    ''' <summary>
    ''' One shared instance of each for the whole program. Any code can read or write them, and
    ''' nothing here guards concurrent access.
    ''' </summary>
    Public TQ_STRUCT_TO_PLUGIN As _TQ_STRUCT_TO_PLUGIN
    Public TQ_STRUCT_FROM_PLUGIN As _TQ_STRUCT_FROM_PLUGIN
    ''' <summary>
    ''' Starts False and is never set within this module.
    ''' </summary>
    Public PluginAlive As Boolean = False

    ''' <summary>
    ''' Hub port each motor channel is expected on. The defaults are distinct so no two motors share
    ''' a port. Change them to match the wiring.
    ''' </summary>
    Public THR1_Motor_Hubport As Integer = 1 'Default 1
    Public THR2_Motor_Hubport As Integer = 2 'Default 2
    Public Speedbrake_Motor_Hubport As Integer = 3 'Default 3

End Module
