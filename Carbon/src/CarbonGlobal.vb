' Holds a shared CustomColors array and an OS check, WindowsXp, that returns False only on the NT
' platform at version 5.0.
Option Strict On
Option Explicit On

Module CarbonGlobal

    Public CustomColors() As Integer


    Public Function WindowsXp() As Boolean
        Dim xp As OperatingSystem

        xp = System.Environment.OSVersion

        With xp
            ' Any other platform, major version or minor version falls through the nested Selects
            ' to the final True, so NT 5.1 and NT 6.1 both give True.
            Select Case .Platform

                Case PlatformID.Win32NT
                    Select Case .Version.Major
                        Case 5
                            Select Case .Version.Minor
                                Case 0
                                    Return (False)
                            End Select
                    End Select
            End Select
        End With

        Return (True)
    End Function

End Module
