Public Class ModelsTests

    <Fact>
    Public Sub UpdateScriptReferences_RewritesOldProgIDsOnce()
        Dim script = "Set qa = CreateObject(""QWAccessClass.QWAccess"")" & vbCrLf & "Set t = CreateObject(""qwtool.dBase"")"
        Assert.True(ModelUtils.HasScriptReferencesToUpdate(script))

        Dim updated = ModelUtils.UpdateScriptReferences(script, "admin")

        Assert.Contains("CreateObject(""QWAccess60.Connection"")", updated)
        Assert.Contains("CreateObject(""QWTool60.dBase"")", updated)
        Assert.False(ModelUtils.HasScriptReferencesToUpdate(updated))
        ' A second run finds its marker and adds no second header.
        Assert.Equal(updated, ModelUtils.UpdateScriptReferences(updated, "admin"))
    End Sub

    <Fact>
    Public Sub SecurityLevelEnumConverter_WritesAndReadsLetterCodes()
        Dim converter As New SecurityLevelEnumConverter()
        Dim level = SecurityLevelFlags.Read Or SecurityLevelFlags.Edit Or SecurityLevelFlags.Delete Or SecurityLevelFlags.AcknowledgeAlarm

        Assert.Equal("TEDX", converter.ConvertToString(level))
        Assert.Equal(level, converter.ConvertFromString("xdet"))
        Assert.Equal(SecurityLevelFlags.NoRestrictions, converter.ConvertFromString(""))
    End Sub

    <Fact>
    Public Sub GetRelatedApplicationFiles_FollowsTheVersion6Extension()
        Dim files = ApplicationSchemaModel.GetRelatedApplicationFiles("Plant.QWT6")

        Assert.Equal("Plant.QWD6", files("QWD"))
        Assert.Equal("Plant.QWM6.TMP", files("QWM.TMP"))
        Assert.Equal("Plant.ADL", files("ADL"))
        Assert.Equal("Plant.QWD", ApplicationSchemaModel.GetRelatedApplicationFiles("Plant.QWT")("QWD"))
    End Sub

    <Fact>
    Public Sub ViewFilterKeepsAnApostropheInsideItsQuotedValue()
        Dim filter As New ViewFilterModel With {.Logic = ViewFilterModel.LogicConstants.And, .OpenBracket = "(", .Variable = 12, .Condition = "=", .Value = "O'Neil", .ClosedBracket = ")"}

        Assert.Equal("""AND"",""("",""12"",""="",""O'Neil"","")""", filter.ToString())
    End Sub

    <Fact>
    Public Sub FieldCloneKeepsPopupIDAndQuickJump()
        Dim field As New FieldSchemaModel With {.PopupID = 3, .QuickJump = True}
        Dim copy = CType(field.Clone(), FieldSchemaModel)

        Assert.Equal(3, copy.PopupID)
        Assert.True(copy.QuickJump)
    End Sub

End Class
