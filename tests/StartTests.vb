''' <summary>
''' Checks the main form's first load: the two frames from the ini file written by Browser, and the
''' MibData and TrapData tables parsed from the MIB file. It then parses the same file again, with
''' LF line ends and its closing lines cut, into the same global tables. The new entries are
''' compared with the first ones as text, and Finally restores every global, so other tests still
''' see the tables of a single load.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub MainFormLoadsTheMibsAndTheFramesOfTheIniFile()
        OnUi(Sub()
                 Dim f = Browser()
                 Assert.Equal({"Frame 1", "Frame 2"}, f.Tree1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
                 Dim slotOID = MibData(Mib("slotOID"))
                 Assert.Equal({8 + 3, 43, 6, 1, 4, 1, 20462, 3, 1, 1, 1, 2}, slotOID.mtiOID.Take(12).Select(Function(c) CInt(c)).ToArray())
                 Assert.Equal(tSmiSyntax.smiOID, CType(slotOID.mtiSyntax, tSmiSyntax))
                 Assert.Equal(ctsReadOnly, MibData(Mib("slotOID")).mtsAccess)
                 Assert.Equal(tSmiSyntax.smiENUM, CType(MibData(Mib("fmxMode")).mtiSyntax, tSmiSyntax))
                 Assert.Contains("test(3)", MibData(Mib("fmxMode")).mtsEnum)
                 Assert.Equal(tSmiSyntax.smiSTR, CType(MibData(Mib("updateMode")).mtiSyntax, tSmiSyntax))
                 Assert.Equal(ctsReadWrite, MibData(Mib("updateMode")).mtsAccess)
                 Assert.Equal(0, CInt(MibData(Mib("slotEntry")).mtiSyntax))
                 Assert.Equal("The gain of the module in dB.", MibData(Mib("fmxGain")).mtsDescription)
                 Dim trap = TrapData.First(Function(t) t.ttsName = "fmxChange")
                 Assert.Equal(2, CInt(trap.ttiNumber))
                 Assert.Equal("fmx4100", MibData(trap.ttiEnterprise).mtsName)
                 Assert.Contains("fmxName", trap.ttsVariables)
                 ' A second MIB file with LF line ends and no line end after its last trap: the same objects and traps again.
                 Dim mibs = MibData, traps = TrapData, objects = iOidPos, before = iTotOidPos, trapCount = iTrapPos
                 ' Each entry is flattened to one string, so the two sequences compare by content.
                 Dim text = Function(m As MibType) m.mtsName & " " & String.Join(".", m.mtiOID) & " " & m.mtiSyntax & " " & m.mtsAccess & " " & m.mtsDescription & m.mtsEnum
                 Dim trapText = Function(t As TrapType) t.ttsName & " " & t.ttiEnterprise & " " & t.ttsVariables & " " & t.ttsDescription & " " & t.ttiNumber
                 Try
                     GetType(frmMain).GetField("sRawData", BindingFlags.NonPublic Or BindingFlags.Instance) _
                         .SetValue(f, IO.File.ReadAllText(IO.Path.Combine(Folder, "Mibs", "FENROVIO-MIB.my")).Replace(vbCrLf, vbLf).Replace(vbLf & vbLf & "END" & vbLf, ""))
                     ' The offset is advanced past the objects already loaded. The assertion
                     ' expects the second parse's objects from iTotOidPos + 1 onward, and the
                     ' first ones from before + 1.
                     iTotOidPos = iOidPos + iTotOidPos
                     GetType(frmMain).GetMethod("ProcMibs", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
                     Assert.Equal(mibs.Skip(before + 1).Take(objects).Select(text), MibData.Skip(iTotOidPos + 1).Select(text))
                     Assert.Equal(traps.Skip(1).Select(trapText), TrapData.Skip(trapCount + 1).Select(trapText))
                 Finally
                     ' Restored even when an assertion fails, since these globals are shared with
                     ' every later test.
                     MibData = mibs : TrapData = traps : iOidPos = objects : iTotOidPos = before : iTrapPos = trapCount
                 End Try
             End Sub)
    End Sub
End Class
