Imports System.IO

Public Class IxlaViaTests

    Private Const HexFile As String =
        ":020000040000FA" & vbCrLf &
        ":100800000102030405060708090A0B0C0D0E0F1000" & vbCrLf &
        ":00000001FF" & vbCrLf

    ' 16 data bytes at &H800, summed with 0xFF for every byte missing up to &H7FE0.
    Private ReadOnly FlaSequence As String() =
        {"S;", "E", "W1008000102030405060708090A0B0C0D0E0F10", "W047FE058B8FFFF", "R"}

    <Fact>
    Public Sub RddReply_IsParsedIntoProbeAndDeviceData()
        Dim measurement As New DeviceBase.DeviceMeasurement()
        Dim reply = "001;35.00;%rh;0;=;23.00;°C;0;=;Dp;12.20;°C;0;=;19;V1.2-1;123456;HC2ASim;0;"

        measurement.SetData(reply)

        Assert.Equal(35.0F, measurement.Probe(0).Humi)
        Assert.Equal(23.0F, measurement.Probe(0).Temp)
        Assert.Equal("°C", measurement.Probe(0).TempUnit)
        Assert.Equal("123456", measurement.Serialnumber)
        Assert.Equal("HC2ASim", measurement.Description)

        ' A dual-calc block carries the device alarm byte at the end of its five-field tail.
        measurement.SetData("010;35.00;%rh;0;=;23.00;°C;0;=;Dp;12.20;°C;0;=;Tw;16.10;°C;0;+;19;V1.2-1;123456;HC2ASim;2;")
        Assert.Equal(2, measurement.DeviceAlarm)
    End Sub

    <Fact>
    Public Sub HygroClipProperties_SetFromReply_ChangedSettingIsInGetData()
        Dim props As New HygroClip.DeviceProperties()
        props.SetData(String.Concat(Enumerable.Repeat("032;", 155)))
        props.Description = "ROOM 1"

        Dim data = props.GetData()

        Assert.Equal(7, data.Length)
        Assert.Equal(props.WriteCommand.Length, data.Length)
        Assert.StartsWith("0;0130;", data(3))
        Assert.Equal({"082", "079", "079", "077", "032", "049"}, data(3).Split(";"c).Skip(22).Take(6).ToArray())
        Assert.Equal("5;0;0;", data(6))
    End Sub

    <Fact>
    Public Sub HexFile_LoadedIntoFirmwareUpdate_GivesFlaSequence()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".hex")
        IO.File.WriteAllText(file, HexFile)
        Dim update As New DeviceBase.FirmwareUpdate()

        Assert.True(update.LoadFile(file))

        Assert.Equal(FlaSequence, update.GetData())
        Assert.All(update.WriteCommand, Sub(c) Assert.Equal("FLA", c))
        IO.File.Delete(file)
    End Sub
End Class
