''' <summary>
''' Points the service's code at the ERP stand-in (stubs/erp-db/setup.sh, folder from SYTAREL_ERP,
''' default /tmp/sytarel-erp) the way the service starts: Config.xml beside the entry assembly,
''' then cEinst.Read_All.
''' </summary>
Public Module TestErp

    Public ReadOnly Property ErpPfad As String
        Get
            Return If(Environment.GetEnvironmentVariable("SYTAREL_ERP"), "/tmp/sytarel-erp") & "/"
        End Get
    End Property

    Public Sub WriteConfig(sHandwerk As String)
        File.WriteAllText(Path.Combine(modAf.ApplicationPath(), "Config.xml"),
            "<NewDataSet><Config><Name>Handwerk-Directory</Name><Value>" & sHandwerk & "</Value></Config></NewDataSet>")
    End Sub

    ''' <summary>
    ''' Reads the settings of the stand-in ERP; True when they are complete.
    ''' </summary>
    Public Function Einlesen() As Boolean
        WriteConfig(ErpPfad)
        Return cEinst.Read_All()
    End Function

    ''' <summary>
    ''' Waits up to 15 s for a condition that another thread or process brings about.
    ''' </summary>
    Public Sub WaitFor(bed As Func(Of Boolean))
        For i = 1 To 150
            If bed() Then Return
            Threading.Thread.Sleep(100)
        Next
        Assert.True(bed())
    End Sub

End Module
