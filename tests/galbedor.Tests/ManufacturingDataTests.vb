Imports galbedor
Imports System.Xml.XPath
Imports System.Xml.Xsl

''' <summary>
''' The manufacturing-data commands: tables on the draft sheet from the current calculation or the
''' part of the selected view, and the template dialog with its option.
''' </summary>
Public Class ManufacturingDataTests

    ''' <summary>
    ''' A gear part with its flank lists FL1 and FL2 and its root list FU. The manufacturing text
    ''' goes in just before the part closes, so an empty string gives a part with no
    ''' Manufacturingdata.
    ''' </summary>
    Private Shared Function Gear(ByVal index As Integer, ByVal manufacturing As String) As String
        Return "<Part index=""" & index & """><z>20</z><d_a>44</d_a><b>20</b>" &
               "<FL1><P x=""-2.6"" y=""21.8""/><P x=""-2.3"" y=""20""/><P x=""-1.9"" y=""18.3""/></FL1><FU><P x=""-1.4"" y=""17.6""/><P x=""0"" y=""17.4""/><P x=""1.4"" y=""17.6""/></FU>" &
               "<FL2><P x=""1.9"" y=""18.3""/><P x=""2.3"" y=""20""/><P x=""2.6"" y=""21.8""/></FL2>" + manufacturing + "</Part>"
    End Function

    ''' <summary>
    ''' The table values come from this element, not from the part's own elements. hand is the key
    ''' md_left, which the table translates.
    ''' </summary>
    Private Shared Function Data(ByVal z As Integer, ByVal m_n As String) As String
        Return "<Manufacturingdata><z>" & z & "</z><m_n>" + m_n + "</m_n><alpha_n>20</alpha_n><beta>0</beta><hand>md_left</hand><x>-0.25</x>" &
               "<d>40</d><W_k>15.3712</W_k><k>3</k><quality>7</quality></Manufacturingdata>"
    End Function

    ''' <summary>A connected host whose settings name the calculation.</summary>
    Private Shared Function HostFor(ByVal calculation As String, ParamArray settings As String()) As SEHost.Host
        Dim file As String = Path.Combine(Path.GetTempPath(), "calc-" + Guid.NewGuid().ToString("N") + ".xml")
        IO.File.WriteAllText(file, calculation)
        ' The caller's key/value pairs come first. Then the Java check is turned off and calcfile
        ' names the new file, so connecting never stops at a runtime dialog.
        WriteSettings(settings.Concat({"isJavaCheckDisabled", "true", "calcfile", file}).ToArray())
        Return ConnectedHost()
    End Function

    Private Shared Function Rows(ByVal table As SolidEdgeDraft.Table) As String()
        ' Table rows are 1-based. Each row becomes "label | value" from its first two cells, so a
        ' whole table can be compared as one array.
        Return Enumerable.Range(1, table.Rows).Select(Function(r) table.Cell(r, 1) + " | " + table.Cell(r, 2)).ToArray()
    End Function

    <Fact>
    Public Sub CurrentCalculationGivesTheGearsTableInTheCurrentLanguage()
        Dim host As SEHost.Host = HostFor("<GearTrain3>" + Gear(1, "") + Gear(2, Data(31, "2.5")) + Gear(3, "") + "</GearTrain3>")
        Dim draft As SolidEdgeDraft.DraftDocument = host.NewDraft()
        host.RunCommand(22)
        ' Only gear 2 carries manufacturing data, and its table shows z 31 from Data rather than
        ' the part's 20. Decimals default to two places, so 2.5 gives 2.50 and 15.3712 gives
        ' 15.37, while z, k and quality stay whole numbers.
        Assert.Equal({"Zähnezahl | 31", "Normalmodul | 2.50", "Eingriffswinkel | 20.00", "Schrägungswinkel | 0.00", "Flankenrichtung | links",
                      "Profilverschiebungsfaktor | -0.25", "Teilkreisdurchmesser | 40.00", "Zahnweite | 15.37", "Messzähnezahl | 3", "Verzahnungsqualität | 7"},
                     Rows(draft.ActiveSheet.Tables(1)))

        ' After command 28, the next table from command 22 has English labels, so its fifth row
        ' reads "Hand of helix | left".
        host.RunCommand(28)
        host.RunCommand(22)
        Assert.Equal("Hand of helix | left", Rows(draft.ActiveSheet.Tables(2))(4))
    End Sub

    <Fact>
    Public Sub SelectedViewGivesTheTableOfTheViewedPartsCalculation()
        ' With nodecimalplaces 3, the module 3 comes out as 3.000. Command 17 stores the
        ' calculation with the part.
        Dim host As SEHost.Host = HostFor("<GearPair>" + Gear(1, Data(17, "3")) + Gear(2, "") + "</GearPair>", "nodecimalplaces", "3")
        host.RunCommand(17)
        ' The settings are pointed at a file that does not exist and then reloaded. The view's
        ' table below can then only come from the data the part keeps.
        WriteSettings("isJavaCheckDisabled", "true", "calcfile", Path.Combine(Path.GetTempPath(), "none.xml"), "nodecimalplaces", "3")
        XML.IniXML()
        Dim draft As SolidEdgeDraft.DraftDocument = host.NewDraft()
        host.RunCommand(47)
        Assert.Equal({"Zähnezahl | 17", "Normalmodul | 3.000"}, Rows(draft.ActiveSheet.Tables(1)).Take(2))

        ' Command 21 reads the current calculation, which now fails: the read error is shown and
        ' no second table is placed.
        Dim dialogs = WithDialogs(Sub() host.RunCommand(21))
        Assert.Equal({"eAssistant - Solid Edge: " + readErrorText}, dialogs)
        Assert.Equal(1, draft.ActiveSheet.Tables.Count)
    End Sub

    <Fact>
    Public Sub MissingDraftViewOrManufacturingDataAreToldAndNothingIsPlaced()
        Dim host As SEHost.Host = HostFor("<GearPair>" + Gear(1, "") + "</GearPair>")
        ' Without a draft, the command stops at its first check and asks for a drawing.
        Assert.Equal({"eAssistant - Solid Edge: Bitte öffnen Sie zuerst eine Zeichnung."}, WithDialogs(Sub() host.RunCommand(21)))
        Dim draft As SolidEdgeDraft.DraftDocument = host.NewDraft()
        ' With a draft open but no view selected, command 47 gives the next message.
        Assert.Equal({"eAssistant - Solid Edge: Bitte wählen Sie eine Zeichnungsansicht eines Teils."}, WithDialogs(Sub() host.RunCommand(47)))
        ' The part has no Manufacturingdata, so the message explains where such data come from and
        ' nothing is placed. bMessageGE is False afterwards.
        Dim dialogs = WithDialogs(Sub() host.RunCommand(21))
        Assert.Equal({"eAssistant - Solid Edge: www.product-site.example | Die Fertigungsdaten werden im Berechnungsmodul mit der Fertigungsdatenberechnung ermittelt. | " +
                      "Die Berechnung enthält keine Fertigungsdaten für dieses Teil."}, dialogs)
        Assert.Equal(0, draft.ActiveSheet.Tables.Count)
        Assert.False(SE.bMessageGE)
    End Sub

    <Fact>
    Public Sub TheTemplateDialogChoosesCancelsAndCanBeTurnedOffAndOnAgain()
        ' A bevel part whose manufacturing data carry m_e, m_mn and beta_m in place of a normal
        ' module.
        Dim bevel As String = "<BevelGearPair><Part index=""1""><z>17</z><d_ae>60</d_ae><delta>30</delta><b>12</b><h>4.4</h><Manufacturingdata>" &
                              "<z>17</z><m_e>3.5</m_e><m_mn>3</m_mn><alpha_n>20</alpha_n><beta_m>35</beta_m><hand>md_right</hand><delta>26.5</delta><d_e>59.5</d_e><quality>8</quality></Manufacturingdata></Part></BevelGearPair>"
        Dim host As SEHost.Host = HostFor(bevel)
        Dim draft As SolidEdgeDraft.DraftDocument = host.NewDraft()
        ' The first answer picks the spiral bevel template in the dialog. Its fourth row shows
        ' beta_m 35 as the mean spiral angle, and the option flag is left False.
        Dim dialogs = WithDialogs(Sub() host.RunCommand(63), "ManufacturingdataSpiralBG|OK")
        Assert.Equal({"Fertigungsdaten: Vorlage:"}, dialogs)
        Assert.Equal("Mittlerer Spiralwinkel | 35.00", Rows(draft.ActiveSheet.Tables(1))(3))
        Assert.False(SE.bManufactoringDataOptions)

        ' Cancel places no table, so the count stays at one.
        WithDialogs(Sub() host.RunCommand(63), "Abbrechen")
        Assert.Equal(1, draft.ActiveSheet.Tables.Count)

        ' Ticking the box stores showManufactoringdataDialog as false in the settings file. The
        ' next run then places its table with no dialog at all, and that table's second row shows
        ' m_e 3.5.
        WithDialogs(Sub() host.RunCommand(63), "Diesen Dialog nicht mehr anzeigen|OK")
        Assert.Equal("false", ReadSettings().DocumentElement("showManufactoringdataDialog").InnerText)
        Assert.Empty(WithDialogs(Sub() host.RunCommand(63)))
        Assert.Equal("Äußerer Modul | 3.50", Rows(draft.ActiveSheet.Tables(3))(1))

        ' Command 26 shows one dialog and turns the option back on, both in the settings file and
        ' in the shared field.
        Assert.Single(WithDialogs(Sub() host.RunCommand(26), "OK"))
        Assert.Equal("true", ReadSettings().DocumentElement("showManufactoringdataDialog").InnerText)
        Assert.True(showManufactoringdataDialog)
    End Sub

    <Fact>
    Public Sub XPathContextFormatsTranslatesAndRefusesWhatItDoesNotKnow()
        ' English and one decimal place are what $lang and $format give inside the template below.
        WriteSettings("isJavaCheckDisabled", "true", "language", "english", "nodecimalplaces", "1")
        ConnectedHost()
        Dim template As String = Path.GetTempFileName()
        ' Labels and values are XPath expressions evaluated against the part, with q bound to the
        ' extension namespace.
        File.WriteAllText(template, "<t xmlns:q=""http://galbedorXpathExtensions""><row label=""q:lang('md_z')"" value=""q:format(v, $format)""/>" &
                                    "<row label=""q:lang(key)"" value=""concat($lang, '-', q:format(w, '0.000'), '-', q:format(key, '0'))""/></t>")
        Dim part As New XmlDocument
        part.LoadXml("<Part><v>2.46</v><w>1,5</w><key>md_left</key></Part>")
        ' v 2.46 at one decimal gives 2.5. w written as 1,5 still formats as 1.500, so a comma is
        ' read as the decimal separator. key md_left is no number, so q:format returns it
        ' unchanged, and q:lang(key) translates it to "left".
        Dim rows = ReadTable(template, part.DocumentElement)
        Assert.Equal({"Number of teeth", "2.5"}, rows(0))
        Assert.Equal({"left", "en-1.500-md_left"}, rows(1))

        ' An unknown function, an unknown variable, q:format with one argument and a prefixed
        ' variable each make the read throw instead of giving a row.
        For Each wrong In {"q:round(v)", "$size", "q:format(v)", "$q:format"}
            File.WriteAllText(template, "<t xmlns:q=""http://galbedorXpathExtensions""><row label=""'x'"" value=""" + wrong + """/></t>")
            Assert.ThrowsAny(Of Exception)(Function() ReadTable(template, part.DocumentElement))
        Next
    End Sub

End Class
