' Replaces the maker's DalnoZo library (not available): the base control of the 3D preview. It
' makes the stand-in Direct3D device of stubs/DirectX, which draws nothing.
Imports System.Windows.Forms
Imports Microsoft.DirectX.Direct3D

Public Class Direct3DControl
    Inherits UserControl

    Private _D3DDevice As Device

    Public ReadOnly Property D3DDevice As Device
        Get
            Return _D3DDevice
        End Get
    End Property

    Public Sub New()
        _D3DDevice = New Device
        OnDeviceReset(True)
    End Sub

    ''' <summary>
    ''' Runs once the device is made (Initialise) and whenever it is reset.
    ''' </summary>
    Protected Overridable Sub OnDeviceReset(ByVal Initialise As Boolean)
    End Sub

    ''' <summary>
    ''' Runs before the device is reset, and with Uninitialise before it is released.
    ''' </summary>
    Protected Overridable Sub OnDeviceLost(ByVal Uninitialise As Boolean)
    End Sub

    ''' <summary>
    ''' False when there is no device to draw this frame with.
    ''' </summary>
    Public Function Process() As Boolean
        Return _D3DDevice IsNot Nothing
    End Function

    ''' <summary>
    ''' Shows the frame; the stand-in device has no picture to show.
    ''' </summary>
    Public Sub Present()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _D3DDevice IsNot Nothing Then
            OnDeviceLost(True)
            _D3DDevice = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
