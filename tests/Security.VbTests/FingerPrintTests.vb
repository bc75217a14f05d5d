Public Class FingerPrintTests

    ' A5: the licence fingerprint is read from this machine through WMI (the stand-in in stubs/Management).
    <Fact>
    Public Sub A5_FingerPrintComesFromThisMachineAndIsStable()
        Dim first As New clsApplicationData.clsLicence2()
        Dim second As New clsApplicationData.clsLicence2()
        first.GenerateFingerPrint()
        second.GenerateFingerPrint()

        Assert.Matches("^[0-9A-F]+(-[0-9A-F]+){7}$", first.HardwareID)
        Assert.Equal(first.HardwareID, second.HardwareID)
        ' What every query answering nothing gives (the MD5 of three empty parts): not this machine.
        Assert.NotEqual("8B5D-9936-3270-804F-6CD9-B4CF-54C2-D7F3", first.HardwareID)
    End Sub
End Class
