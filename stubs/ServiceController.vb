Imports System.IO
Imports System.ServiceProcess

'/*==========================================================================*/
'/* 機能：Windows サービスマネージャの代替（Windows 以外のビルドのみ）       */
'/*--------------------------------------------------------------------------*/
'/* 備考                                                                     */
'/*     A stand-in for the Windows service manager, built only off Windows.  */
'/*     The service's status is kept as its name in "<service>.service"      */
'/*     beside the program; with no file the service is Stopped.            */
'/*==========================================================================*/
Public Class ServiceController

    Private ReadOnly StatePath As String

    Public Sub New(ByVal name As String)
        StatePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name & ".service")
    End Sub

    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            If File.Exists(StatePath) = False Then
                Return ServiceControllerStatus.Stopped
            End If
            Return CType([Enum].Parse(GetType(ServiceControllerStatus), File.ReadAllText(StatePath).Trim()), ServiceControllerStatus)
        End Get
    End Property

    Public Sub Start()
        File.WriteAllText(StatePath, ServiceControllerStatus.Running.ToString())
    End Sub

    Public Sub [Stop]()
        File.WriteAllText(StatePath, ServiceControllerStatus.Stopped.ToString())
    End Sub

    Public Sub Pause()
        File.WriteAllText(StatePath, ServiceControllerStatus.Paused.ToString())
    End Sub

    Public Sub [Continue]()
        Start()
    End Sub

    ' The stand-in holds no handle to release.
    Public Sub Close()
    End Sub

End Class
