' Tests that drive the employee register form on the UI thread to check how photos are chosen,
' removed, enlarged and scanned, and how the attachments dialog works. Each test starts from a
' fresh data folder and opens the register. It inserts an employee and then clicks buttons, first
' setting up with Quando what each dialog should do and with ScegliFile which file to pick, before
' the click that opens them. Riapri closes the form and opens it again, so the checks after it
' read what SALVA wrote to disk. Immagine writes the source pictures outside the data folder, so a
' copy inside the Foto subfolder can be told apart from the original.
Imports Xunit

''' <summary>
''' The photo jobs (choose, remove, enlarge, scan) and the attachments of the register.
''' </summary>
Public Class FotoAllegatiTests

    ''' <summary>
    ''' A PNG of the given size in a new folder outside the data folder.
    ''' </summary>
    Private Shared Function Immagine(ByVal Nome As String, ByVal Larghezza As Integer, ByVal Altezza As Integer) As String
        ' A Guid-named folder for each call keeps the pictures of one test apart and outside the
        ' data folder.
        Dim Cartella As String = IO.Path.Combine(IO.Path.GetTempPath, "immagini-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Cartella)
        ' A blank bitmap whose only meaningful feature is its size: the tests recognise which
        ' picture is shown by its dimensions, such as 30×40 against 50×20.
        Using Bitmap As New Bitmap(Larghezza, Altezza)
            Bitmap.Save(IO.Path.Combine(Cartella, Nome), Imaging.ImageFormat.Png)
        End Using
        Return IO.Path.Combine(Cartella, Nome)
    End Function

    ''' <summary>
    ''' Gives Nothing once the photo has been removed from the form.
    ''' </summary>
    Private Shared Function Foto(ByVal Modulo As Anagrafica) As Image
        Return Leggi(Of PictureBox)(Modulo, "picFoto").Image
    End Function

    ''' <summary>
    ''' Closing and reopening the form makes later assertions read the saved files rather than
    ''' in-memory state; the employee search dialog shown on opening is simply confirmed.
    ''' </summary>
    Private Shared Function Riapri(ByVal Modulo As Anagrafica, ByVal Cartella As String) As Anagrafica
        Modulo.Close()
        Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
        Return ApriAnagrafica(Cartella)
    End Function

    <Fact>
    Public Sub ScegliFoto_CopiataSalvataERicaricata_TogliFotoLaToglieDalRecord()
        Dim Cartella As String = NuovaCartellaDati()
        Dim Ritratto As String = Immagine("ritratto.png", 30, 40)
        ' A text file with an image extension, to check that the content is rejected and not just
        ' the file name.
        Dim Testo As String = IO.Path.Combine(IO.Path.GetDirectoryName(Ritratto), "nota.jpg")
        IO.File.WriteAllText(Testo, "non è un'immagine")
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Inserisci(Modulo, "Rossi", "Mario", 0)
                 ' The file choice must be queued before the click that opens the file dialog.
                 ScegliFile(Ritratto)
                 Clic(Leggi(Of Button)(Modulo, "btnFoto"))
                 Assert.Equal(New Size(30, 40), Foto(Modulo).Size)
                 ' The chosen picture is copied into the Foto subfolder under its own name.
                 Assert.True(IO.File.Exists(IO.Path.Combine(Cartella, "Foto", "ritratto.png")))
                 Premi(Modulo, "SALVA")

                 ScegliFile(Testo)
                 ' OK answers the message box that reports the file is not an image.
                 Rispondi(DialogResult.OK)
                 Clic(Leggi(Of Button)(Modulo, "btnFoto"))
                 Assert.Contains("Il file scelto non è un'immagine", Messaggi.Last)
                 Assert.False(IO.File.Exists(IO.Path.Combine(Cartella, "Foto", "nota.jpg")))

                 Modulo = Riapri(Modulo, Cartella)
                 Premi(Modulo, "ABBANDONA")
                 Assert.Equal(New Size(30, 40), Foto(Modulo).Size)
                 ' Moving on releases the photo shown before, and with it its file.
                 Dim Mostrata As Image = Foto(Modulo)
                 Premi(Modulo, "PRIMO")
                 ' Reading Width of a disposed Image raises ArgumentException, which is how the
                 ' release is detected.
                 Assert.Throws(Of ArgumentException)(Function() Mostrata.Width)
                 Clic(Leggi(Of Button)(Modulo, "btnNoFoto"))
                 Assert.Null(Foto(Modulo))
                 ' Removing the photo marks the record as modified, so the SALVA that follows
                 ' writes the record without a photo.
                 Assert.True(Leggi(Of Boolean)(Modulo, "bModifica"))
                 Premi(Modulo, "SALVA")
                 Assert.Null(Foto(Riapri(Modulo, Cartella)))
             End Sub)
    End Sub

    <Fact>
    Public Sub Ingrandisci_MostraOgniVoltaLaFotoAttuale()
        Dim Cartella As String = NuovaCartellaDati()
        Dim Prima As String = Immagine("prima.png", 30, 40), Seconda As String = Immagine("seconda.png", 50, 20)
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Inserisci(Modulo, "Rossi", "Mario", 0)
                 Dim Mostrate As New List(Of Size)
                 For Each Percorso As String In {Prima, Seconda}
                     ScegliFile(Percorso)
                     Clic(Leggi(Of Button)(Modulo, "btnFoto"))
                     For Volta As Integer = 1 To 2
                         ' A handler is registered before every click, so each of the four
                         ' enlargements records the viewer's picture size and closes it with
                         ' Annulla.
                         Quando(Of VisualizzatoreImmagini.Visualizza)(Sub(f)
                                                                          Mostrate.Add(Leggi(Of PictureBox)(f, "picFoto").Image.Size)
                                                                          Clicca(f, "Annulla")
                                                                      End Sub)
                         Clic(Leggi(Of Button)(Modulo, "btnFotoIngrandisci"))
                     Next
                 Next
                 ' Each size appears twice, so the viewer takes the photo shown at each click and
                 ' not one kept from an earlier enlargement.
                 Assert.Equal({New Size(30, 40), New Size(30, 40), New Size(50, 20), New Size(50, 20)}, Mostrate)
             End Sub)
    End Sub

    <Fact>
    Public Sub Scanner_AcquisisceScriveLaFotoColNomeELaSalva()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 ' The apostrophe and the space in the name show up again in the file name checked
                 ' below.
                 Inserisci(Modulo, "D'Amico", "Anna Maria", 0)
                 Quando(Of Scanner.Scan)(Sub(f)
                                             Clicca(f, "Acquisisci")
                                             Clicca(f, "OK")
                                         End Sub)
                 Clic(Leggi(Of Button)(Modulo, "btnScan"))
                 Assert.True(Modulo.Visible)
                 Assert.True(Leggi(Of Boolean)(Modulo, "bModifica"))
                 ' The scanned picture measures 400×500 here.
                 Assert.Equal(New Size(400, 500), Foto(Modulo).Size)
                 Premi(Modulo, "SALVA")
             End Sub)
        ' The file is named Cognome-Nome.jpg, with the apostrophe and the space kept.
        Dim Scritta As String = IO.Path.Combine(Cartella, "Foto", "D'Amico-Anna Maria.jpg")
        Using Letta As Image = Image.FromFile(Scritta)
            ' Comparing RawFormat checks that the bytes really are JPEG and not just the
            ' extension.
            Assert.Equal(Imaging.ImageFormat.Jpeg.Guid, Letta.RawFormat.Guid)
        End Using
        Dim Archivio As New DataTable
        Archivio.ReadXml(IO.Path.Combine(Cartella, "Dipendenti.xml"))
        ' The record stores only the file name, not the full path.
        Assert.Equal("D'Amico-Anna Maria.jpg", Archivio.Rows(0)("Foto"))
    End Sub

    <Fact>
    Public Sub Allegati_AggiungiRimuoviApriConfermaAnnullaEdElimina()
        Dim Cartella As String = NuovaCartellaDati()
        Dim Contratto As String = Immagine("contratto.png", 5, 5), Curriculum As String = Immagine("cv.png", 5, 5)
        Dim Registro As String = VisualizzatoreFinto()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Inserisci(Modulo, "Rossi", "Mario", 0)
                 Quando(Of Allegati)(Sub(f)
                                         Assert.Equal("Rossi Mario", f.txtCognomeNome.Text)
                                         ' The contract is added a second time, and the list below
                                         ' still holds it only once.
                                         ScegliFile(Contratto, Curriculum)
                                         Clicca(f, "Aggiungi")
                                         ScegliFile(Contratto)
                                         Clicca(f, "Aggiungi")
                                         Dim Lista As ListBox = Leggi(Of ListBox)(f, "lstAllegati")
                                         Assert.Equal({"contratto.png", "cv.png"}, Lista.Items.Cast(Of Configurazioni.AllegatoDipendenteClass).Select(Function(a) a.Descrizione))
                                         Lista.SelectedIndex = 1
                                         Clicca(f, "Rimuovi")
                                         Clicca(f, "Apri")
                                         Clicca(f, "Conferma")
                                     End Sub)
                 Premi(Modulo, "ALLEGATI")
                 ' Confirming the dialog marks the record as modified.
                 Assert.True(Leggi(Of Boolean)(Modulo, "bModifica"))
                 Assert.Contains(Contratto, Aperti(Registro, 1).Single)
                 Premi(Modulo, "SALVA")

                 Modulo = Riapri(Modulo, Cartella)
                 Quando(Of Allegati)(Sub(f)
                                         ' After reopening, only the path of the contract remains.
                                         Assert.Equal({Contratto}, Leggi(Of List(Of Configurazioni.AllegatoDipendenteClass))(f, "ListaLavoro").Select(Function(a) a.Percorso))
                                         Clicca(f, "Rimuovi")
                                         ' Annulla throws away the removal: the form stays
                                         ' unmodified and still holds one attachment.
                                         Clicca(f, "Annulla")
                                     End Sub)
                 Premi(Modulo, "ALLEGATI")
                 Assert.False(Leggi(Of Boolean)(Modulo, "bModifica"))
                 Assert.Single(Leggi(Of List(Of Configurazioni.AllegatoDipendenteClass))(Modulo, "AllegatiList"))

                 ' Yes answers the delete confirmation.
                 Rispondi(DialogResult.Yes)
                 Premi(Modulo, "ELIMINA")
                 ' The cleared form takes a new employee: the deleted one's files stay behind.
                 Scrivi(Modulo, "txtCognome", "Bianchi")
                 Premi(Modulo, "SALVA")
             End Sub)
        Dim Archivio As New DataTable
        Archivio.ReadXml(IO.Path.Combine(Cartella, "Allegati.xml"))
        ' Deleting the employee removed the attachment rows, and saving Bianchi added none.
        Assert.Equal(0, Archivio.Rows.Count)
    End Sub
End Class
