' Stand-in for the WinControl service program (WinControlService.exe) that the FHEM server hands
' out beside WinControl.exe. The program only downloads it and checks its product name; Windows'
' service manager, which would run it, is not here.
Module WinControlService

    Sub Main()
        Console.WriteLine("WinControlService stand-in: Windows' service manager runs the service program")
    End Sub

End Module
