''' <summary>
''' MainWindow's template store (CTemplate_x_), the part of ImageMerger that runs without WPF.
''' </summary>
<TestFixture>
Public Class TemplateStoreTests
    Private Shared ReadOnly Sep As String = n.bn(532305725)

    Private Shared Function Shipped() As String
        Return Path.Combine(TestContext.CurrentContext.TestDirectory, "Templates", "Merge as Image.xml")
    End Function

    Private Shared Function TemplateXML(ByVal id As String, ByVal category As String, ByVal name As String) As String
        Return "<template id=""" & id & """><category>" & category & "</category><meta><Name>" & name & "</Name></meta></template>"
    End Function

    <Test>
    Public Sub TheShippedTemplatesFillTheTreeTheNamesAndTheXML()
        Dim store As New ImageMerger.CTemplate_x_
        store.LoadFromFile(Shipped())

        Dim subTypes As Hashtable = store.an("Merge")
        CollectionAssert.AreEquivalent({"Side by side", "Top and bottom"}, subTypes.Keys)
        Assert.AreEqual(0, CType(subTypes("Side by side"), Hashtable).Count)
        Assert.AreEqual("side-by-side", store.ao("Merge" & Sep & "Side by side"))
        Assert.AreEqual("top-bottom", store.ao("Merge" & Sep & "Top and bottom"))
        StringAssert.StartsWith("<template id=""top-bottom"">", store.al("top-bottom"))
        StringAssert.Contains("<ContentType>4</ContentType>", store.al("top-bottom"))
    End Sub

    <Test>
    Public Sub AnAddedTemplateIsWrittenAndLoadsBack()
        Dim store As New ImageMerger.CTemplate_x_
        store.LoadFromFile(Shipped())
        Dim xml As String = TemplateXML("mine", "Frames", "Wide &amp; thin")
        store.aq("mine", xml, "User")
        Assert.AreEqual("mine", store.ao("User" & Sep & "Frames" & Sep & "Wide & thin"))

        Dim file As String = Path.GetTempFileName()
        Try
            store.aq(file)
            Dim loaded As New ImageMerger.CTemplate_x_
            loaded.LoadFromFile(file)
            Assert.AreEqual(xml, loaded.al("mine"))
            Assert.AreEqual("mine", CType(loaded.an("User")("Frames"), Hashtable)("Wide & thin"))
            Assert.AreEqual("side-by-side", loaded.ao("Merge" & Sep & "Side by side"))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Test>
    Public Sub ATemplateAddedAgainReplacesItsOldPlace()
        Dim store As New ImageMerger.CTemplate_x_
        store.aq("mine", TemplateXML("mine", "Frames", "Wide"), "User")
        store.aq("mine", TemplateXML("mine", "Borders", "Wide"), "User")

        CollectionAssert.AreEquivalent({"Borders"}, CType(store.an("User"), Hashtable).Keys)
        Assert.IsFalse(store.ao.ContainsKey("User" & Sep & "Frames" & Sep & "Wide"))
        Assert.AreEqual("mine", store.ao("User" & Sep & "Borders" & Sep & "Wide"))
        Assert.AreEqual(1, store.al.Count)
    End Sub
End Class
