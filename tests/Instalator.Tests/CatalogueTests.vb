Imports Xunit
' The tests share modMain's state (App, sFiles), so none of them runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CatalogueTests
    <Fact>
    Public Sub ProductNameLoadsStrewnTeaWithItsFiles()
        LoadSetting(ProductName)
        Assert.Equal("Strewn Tea", App.Name)
        Assert.Equal("StrewnTea", App.SafeName)
        Assert.Equal("1.2.2", App.Version)
        Assert.Equal("", App.SQL)
        Assert.Equal(2, sFiles.Length)
        Assert.Equal("StrewnTea.exe", sFiles(0).Name & "." & sFiles(0).Extension)
        Assert.False(sFiles(0).OnlyRemove Or sFiles(0).Database)
        Assert.Equal("hanyu.xml", sFiles(1).Name & "." & sFiles(1).Extension)
        Assert.True(sFiles(1).Database)
        Assert.False(sFiles(1).OnlyRemove)
    End Sub

    <Fact>
    Public Sub OtherProductsAndUnknownName()
        LoadSetting("Zaruky")
        Assert.Equal("4.0", App.SQL)
        Assert.Equal("4.1.5", App.Version)
        Dim Files() As myAppFiles = sFiles
        ' An unknown name leaves App and sFiles as they were.
        LoadSetting("Nic")
        Assert.Equal("Záruky", App.Name)
        Assert.Same(Files, sFiles)
    End Sub
End Class
