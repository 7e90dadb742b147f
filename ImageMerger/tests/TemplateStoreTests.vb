''' <summary>
''' MainWindow's template store (CTemplate), the part of ImageMerger that runs without WPF.
''' </summary>
<TestFixture>
Public Class TemplateStoreTests
    ''' <summary>
    ''' Text that joins the levels of a category path into one TemplateIDs key; every key asserted
    ''' below, such as "Merge" &amp; Sep &amp; "Side by side", is built with it from n.bn.
    ''' </summary>
    Private Shared ReadOnly Sep As String = n.bn(532305725)

    ''' <summary>
    ''' The shipped template file is read from a Templates folder beside the test assembly, so it
    ''' must be copied into the test output folder.
    ''' </summary>
    Private Shared Function Shipped() As String
        Return Path.Combine(TestContext.CurrentContext.TestDirectory, "Templates", "Merge as Image.xml")
    End Function

    ''' <summary>
    ''' The arguments are pasted into the XML unescaped, so callers pass text that is already
    ''' escaped, such as "&amp;amp;" for an ampersand.
    ''' </summary>
    Private Shared Function TemplateDocument(ByVal id As String, ByVal category As String, ByVal name As String) As String
        Return "<template id=""" & id & """><category>" & category & "</category><meta><Name>" & name & "</Name></meta></template>"
    End Function

    <Test>
    Public Sub TheShippedTemplatesFillTheTreeTheNamesAndTheXML()
        Dim store As New ImageMerger.CTemplate
        store.LoadFromFile(Shipped())

        ' PresetTree maps a top category to a Hashtable of its sub-categories; here "Side by side"
        ' is expected to hold an empty Hashtable.
        Dim subTypes As Hashtable = store.PresetTree("Merge")
        CollectionAssert.AreEquivalent({"Side by side", "Top and bottom"}, subTypes.Keys)
        Assert.AreEqual(0, CType(subTypes("Side by side"), Hashtable).Count)
        Assert.AreEqual("side-by-side", store.TemplateIDs("Merge" & Sep & "Side by side"))
        Assert.AreEqual("top-bottom", store.TemplateIDs("Merge" & Sep & "Top and bottom"))
        StringAssert.StartsWith("<template id=""top-bottom"">", store.TemplateXML("top-bottom"))
        StringAssert.Contains("<ContentType>4</ContentType>", store.TemplateXML("top-bottom"))
    End Sub

    <Test>
    Public Sub AnAddedTemplateIsWrittenAndLoadsBack()
        Dim store As New ImageMerger.CTemplate
        store.LoadFromFile(Shipped())
        ' The name is escaped in the XML, but the keys asserted below use the decoded "Wide &
        ' thin", while TemplateXML must give back the escaped text unchanged.
        Dim xml As String = TemplateDocument("mine", "Frames", "Wide &amp; thin")
        ' The third argument becomes the first level of the path, so the key is User, then Frames
        ' from the category element, then the name.
        store.AddTemplate("mine", xml, "User")
        Assert.AreEqual("mine", store.TemplateIDs("User" & Sep & "Frames" & Sep & "Wide & thin"))

        ' GetTempFileName creates the file; the Finally deletes it even when an assertion fails.
        Dim file As String = Path.GetTempFileName()
        Try
            store.SaveToFile(file)
            Dim loaded As New ImageMerger.CTemplate
            loaded.LoadFromFile(file)
            Assert.AreEqual(xml, loaded.TemplateXML("mine"))
            Assert.AreEqual("mine", CType(loaded.PresetTree("User")("Frames"), Hashtable)("Wide & thin"))
            ' The shipped templates must survive the round trip too, so the saved file has to hold
            ' them as well as the added one.
            Assert.AreEqual("side-by-side", loaded.TemplateIDs("Merge" & Sep & "Side by side"))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Test>
    Public Sub ATemplateAddedAgainReplacesItsOldPlace()
        Dim store As New ImageMerger.CTemplate
        ' This store is not loaded from a file, so it holds only the templates added here.
        store.AddTemplate("mine", TemplateDocument("mine", "Frames", "Wide"), "User")
        store.AddTemplate("mine", TemplateDocument("mine", "Borders", "Wide"), "User")

        ' Adding the same id again must move it: the old Frames branch and key disappear and
        ' TemplateXML keeps a single entry.
        CollectionAssert.AreEquivalent({"Borders"}, CType(store.PresetTree("User"), Hashtable).Keys)
        Assert.IsFalse(store.TemplateIDs.ContainsKey("User" & Sep & "Frames" & Sep & "Wide"))
        Assert.AreEqual("mine", store.TemplateIDs("User" & Sep & "Borders" & Sep & "Wide"))
        Assert.AreEqual(1, store.TemplateXML.Count)
    End Sub
End Class
