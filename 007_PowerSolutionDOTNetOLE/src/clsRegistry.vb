' Reads and writes registry values under a given parent key, opening the subkey only for the call
' and closing it afterwards. Reads give Nothing on any failure; writes create a missing subkey and
' report success as a Boolean. The two wrappers fix the parent to LocalMachine and prefix a fixed
' software path.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32

Public Class clsRegistry

    Public Shared Function ReadRegistry(ByVal ParentKey As RegistryKey, ByVal SubKey As String, ByVal ValueName As String) As Object
        Dim CurKey As RegistryKey = Nothing
        Dim RetValue As Object
        Try
            CurKey = ParentKey.OpenSubKey(SubKey, False)
            If CurKey Is Nothing Then
                ' The throw lands in the Catch below, so a missing key returns Nothing just as a
                ' missing value does.
                Throw New Exception("The registry key doesn't exist")
            End If
            RetValue = CurKey.GetValue(ValueName)
        Catch
            RetValue = Nothing
        Finally
            If CurKey IsNot Nothing Then CurKey.Close()
        End Try

        'Return the registry setting
        Return (RetValue)
    End Function

    Public Shared Function ReadMelvetroRegistry(ByVal SubKey As String, ByVal ValueName As String) As Object
        Return ReadRegistry(Registry.LocalMachine, "SOFTWARE\Veltelio\" & SubKey, ValueName)
    End Function

    Public Shared Function WriteDcamRegistry(ByVal SubKey As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        Return WriteRegistry(Registry.LocalMachine, "SOFTWARE\Veltelio\" & SubKey, ValueName, Value)
    End Function

    Public Shared Function WriteRegistry(ByVal ParentKey As RegistryKey, ByVal SubKey As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        Dim CurKey As RegistryKey = Nothing

        Try
            ' Opened writable; any exception here, in CreateSubKey or in SetValue returns False.
            CurKey = ParentKey.OpenSubKey(SubKey, True)
            If CurKey Is Nothing Then
                CurKey = ParentKey.CreateSubKey(SubKey)
            End If
            CurKey.SetValue(ValueName, Value)
        Catch
            'We have had an error
            Return False
        Finally
            ' Runs even after the Catch returns False, so the key is closed on both paths.
            If CurKey IsNot Nothing Then CurKey.Close()
        End Try


        'We should have succeeded
        Return True
    End Function
End Class
