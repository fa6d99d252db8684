' The packet and key rules that LSPro's messages rest on.
<Collection("LSPro")>
Public Class PacketRulesTests

    <Fact>
    Public Sub LSFormatChatBecomesCaretSeparatedPacket()
        ' Caret and semicolon in the text are escaped, as both separate packet fields.
        Dim packet = FormatMessage.LSFormat("7_1", "7_2", Commands.LS_MODE.Chat, "hi^x;y", "")
        ' Mode character 1, escaped text, then the sender id; the recipient id does not appear.
        Assert.Equal(Convert.ToChar(1) & "hi>Z>x>H>y^7_1;", packet)
        Dim back = Func.DeserializePacketWithoutCmd("tok^a^b^Name^Grp^M")
        Assert.Equal("Name", back.Data4)
        Assert.Equal("M", back.Data6)
        ' Fields fill in caret order, so six parts leave Data7 Nothing.
        Assert.Null(back.Data7)
    End Sub

    <Fact>
    Public Sub GetFlagTellsLocalFromRemoteAndFixedModes()
        ' GetFlag compares ids against this shared server id, so 7_15 counts as local and 8_15 as
        ' remote.
        modCommon.LINKSERVERID = 7
        Assert.Equal(12US, Func.GetFlag("7_15", Commands.LS_MODE.Chat))
        Assert.Equal(2US, Func.GetFlag("8_15", Commands.LS_MODE.Chat))
        ' These modes give fixed flags whatever the id.
        Assert.Equal(6US, Func.GetFlag("x", Commands.LS_MODE.ChangeStatus))
        Assert.Equal(17US, Func.GetFlag("x", Commands.LS_MODE.OfflineMessage))
    End Sub

    <Fact>
    Public Sub KeysRoundTripOnlyWithTheirSecret()
        Dim token = MobiFunc.Encrypt("OM^7^15^101010^1", "TOKEN_SECRET_PLACEHOLDER")
        Assert.Equal("OM^7^15^101010^1", MobiFunc.Decrypt(token, "TOKEN_SECRET_PLACEHOLDER"))
        Assert.NotEqual("OM^7^15^101010^1", MobiFunc.Decrypt(token, "OTHERKEY"))
        ' Too short a secret yields an empty string.
        Assert.Equal("", MobiFunc.Encrypt("OM^7^15^101010^1", "SHORT"))
        ' Too few bytes unpack to Nothing.
        Assert.Null(New Packet("PACKET_PASSWORD", "IV_PLACEHOLDER16").UnPack({1, 2, 3}))
        Dim setting = EncryptStr("DB_PASSWORD", "CONFIG_KEY_PLACEHOLDER")
        Assert.Equal("DB_PASSWORD", DecryptStr(setting, "CONFIG_KEY_PLACEHOLDER"))
        Assert.NotEqual("DB_PASSWORD", DecryptStr(setting, "OTHER"))
    End Sub
End Class
