Imports Microsoft.Win32

Namespace ClientCommunication

    Partial Public Class HostInfo_cls

        ''' <summary>
        ''' Registry key (below HKEY_LOCAL_MACHINE) that Windows Update creates while an installed
        ''' update waits for a reboot, and removes at the reboot.
        ''' </summary>
        Private Const WinUpdateRebootRequired_RegKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\WindowsUpdate\Auto Update\RebootRequired"

        ''' <summary>
        ''' True when this computer is on PendingReboot because of a Windows update, that is when
        ''' the WinUpdateRebootRequired_RegKey key exists.
        ''' </summary>
        Public Shared Function CheckIfRebootIsRequired() As Boolean
            Using RebootRequired_Key As RegistryKey = Registry.LocalMachine.OpenSubKey(WinUpdateRebootRequired_RegKey)
                Return RebootRequired_Key IsNot Nothing
            End Using
        End Function

    End Class

End Namespace
