' Writes a Phidget channel's identifying details to the shared Logger as one block. The block
' starts with two blank lines, and the device name and serial label it reports depend on whether
' the channel is a VINT device.
Imports Phidget22

Namespace ExampleUtils
    Public Class PhidgetInfoBox
        Public Sub LogPhidgetInfo(phidget As Phidget22.Phidget)
            Logger.Log(" ", True)
            Logger.Log(" ", True)
            Logger.Log("Channel: " & phidget.Channel.ToString(), True)
            Logger.Log("Version: " & phidget.DeviceVersion.ToString(), True)
            If phidget.DeviceClass = DeviceClass.VINT Then
                ' For a hub-port device, the reported name is the hub's device name rather than
                ' the channel's own.
                If phidget.IsHubPortDevice Then
                    Logger.Log("AttachedDeviceName: " & phidget.Hub.DeviceName, True)
                Else
                    Logger.Log("AttachedDeviceName: " & phidget.DeviceName, True)
                End If
                ' On VINT channels the serial number is labelled as the hub's.
                Logger.Log("Hub Serial Number: " & phidget.DeviceSerialNumber.ToString(), True)
                Logger.Log("HubPort: " & phidget.HubPort.ToString(), True)
            Else
                Logger.Log("AttachedDeviceName: " & phidget.DeviceName, True)
                Logger.Log("SerialNumber: " & phidget.DeviceSerialNumber.ToString(), True)
                Logger.Log("HubPort: " & phidget.HubPort.ToString(), True)
            End If
            If phidget.IsRemote Then
                Logger.Log("IsRemote: True", True)
            Else
                Logger.Log("IsRemote: False", True)
            End If
        End Sub
    End Class
End Namespace
