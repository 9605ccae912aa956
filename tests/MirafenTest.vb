''' <summary>The railway part's commands, typed as a user does on a drawing opened in the host.</summary>
<Collection("host")>
Public Class MirafenTest

    <Fact>
    Public Sub VerificaFerroviaria_scrive_il_report()
        Dim report = Path.Combine(Path.GetTempPath(), "Verifica_Ferroviaria.txt")
        File.Delete(report)
        Apri("ferrovia.xml")
        Digita("VerificaFerroviaria")
        Dim testo = File.ReadAllText(report)
        Assert.Contains("Ferrovia", testo)
        Assert.Contains("ID=", testo)
    End Sub

End Class
