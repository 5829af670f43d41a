' Builds two in-memory string tables, one English and one Italian, and picks the active language
' from the current UI culture. Init fills both tables, and GetString looks up a key in them. Init
' must run before GetString can return real text, because both dictionaries start empty; until
' then every lookup returns the key itself. Init writes through the dictionary indexer, so calling
' it again overwrites entries instead of throwing on duplicate keys. At the end it copies any
' Italian-only keys into the English table, so English serves as the fallback for every key.
Imports System
Imports System.Globalization
Imports System.Collections.Generic

''' <summary>
''' Manages string localization.
''' </summary>
Module Strings

    ''' <summary>
    ''' Holds only "en" or "it". The "en" default applies to any GetString call made before Init.
    ''' </summary>
    Private currentLang As String = "en"

    ''' <summary>
    ''' English table, used whenever Italian is not selected or lacks a key. Init also adds any keys
    ''' that exist only in Italian.
    ''' </summary>
    Private dictEn As New Dictionary(Of String, String)
    ''' <summary>
    ''' Consulted only while currentLang is "it".
    ''' </summary>
    Private dictIt As New Dictionary(Of String, String)
    ''' <summary>
    ''' Initializes the string dictionaries based on the current thread culture.
    ''' </summary>
    Public Sub Init()
        ' Get the default Thread.CurrentThread.CurrentUICulture
        If System.Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName.ToLowerInvariant = "it" Then
            ' Only the two-letter language code is compared, so regional cultures such as it-IT
            ' and it-CH both select Italian.
            currentLang = "it"
        Else
            ' Every other culture falls back to English, for example de-DE, whose code is "de".
            ' The explicit reset means a later Init after a culture change cannot leave Italian
            ' selected.
            currentLang = "en"
        End If

        ' Internal String (Not localized)
        dictEn("AppDataFolderName") = "fxmlviewer"
        dictEn("LogFileName") = "fxmlviewer.log"
        ' TempUtils combines these folder names with the OS temp path, so renaming a value here
        ' moves the temp directories that are cleaned at startup.
        dictEn("TempImagesDirName") = "fxmlviewer_images"
        dictEn("DragTempDirName") = "fxmlviewer_drops"

        ' Folder and file names are duplicated verbatim in Italian so the on-disk locations do not
        ' depend on the UI language.
        dictIt("AppDataFolderName") = "fxmlviewer"
        dictIt("LogFileName") = "fxmlviewer.log"
        dictIt("TempImagesDirName") = "fxmlviewer_images"
        dictIt("DragTempDirName") = "fxmlviewer_drops"

        ' --- Info bar ---
        dictEn("HeaderInfo") = "(c) 2023-6 Jane Example" & vbCrLf & "http://apps.example"
        dictIt("HeaderInfo") = "(c) 2026 Jane Example" & vbCrLf & "http://apps.example"

        dictEn("BatchWindowTitle") = "Unp7m - P7M batch extraction 5.0"
        dictIt("BatchWindowTitle") = "Unp7m - Estrazione massiva P7M 5.0"

        ' --- Batch window ---
        dictEn("BatchColFileName") = "file name"
        dictIt("BatchColFileName") = "nome file"

        dictEn("BatchColStatus") = "state"
        dictIt("BatchColStatus") = "stato"

        dictEn("BatchBtnAdd") = "Add"
        dictIt("BatchBtnAdd") = "Aggiungi"

        dictEn("BatchBtnRemove") = "Remove"
        dictIt("BatchBtnRemove") = "Rimuovi"

        dictEn("BatchBtnClear") = "Clear"
        dictIt("BatchBtnClear") = "Pulisci"

        dictEn("BatchBtnExport") = "Extract"
        dictIt("BatchBtnExport") = "Estrai"

        dictEn("BatchBtnStop") = "Stop"
        dictIt("BatchBtnStop") = "Stop"

        dictEn("BatchMenuInfo") = "Info"
        dictIt("BatchMenuInfo") = "Info"

        dictEn("BatchMenuClose") = "Close"
        dictIt("BatchMenuClose") = "Chiudi"

        dictEn("BatchMenuOpenLog") = "Open log"
        dictIt("BatchMenuOpenLog") = "Apri log"

        dictEn("ThemeSwitchLabel") = "Dark"
        dictIt("ThemeSwitchLabel") = "Scuro"

        dictEn("BatchMenuAdd") = "Add"
        dictIt("BatchMenuAdd") = "Aggiungi"

        dictEn("BatchMenuRemove") = "Remove"
        dictIt("BatchMenuRemove") = "Rimuovi"

        dictEn("BatchMenuClear") = "Clear"
        dictIt("BatchMenuClear") = "Pulisci"

        dictEn("BatchMenuExport") = "Extract"
        dictIt("BatchMenuExport") = "Estrai"

        dictEn("BatchHotkeysTitle") = "Batch hotkeys:"
        dictIt("BatchHotkeysTitle") = "Tasti rapidi batch:"

        ' The hotkey lines pad with spaces so every colon sits at the same column: each prefix,
        ' such as "ctrl&e" plus ten spaces, is sixteen characters long. Edits should keep that
        ' width in both languages.
        dictEn("BatchHotkeyAdd") = "ctrl&o / ctrl&+ : Add files"
        dictIt("BatchHotkeyAdd") = "ctrl&o / ctrl&+ : Aggiungi file"

        dictEn("BatchHotkeyRemove") = "ctrl&- / ctrl&R : Remove selection"
        dictIt("BatchHotkeyRemove") = "ctrl&- / ctrl&R : Rimuovi selezione"

        dictEn("BatchHotkeyClear") = "ctrl&Delete     : Clear list"
        dictIt("BatchHotkeyClear") = "ctrl&canc       : Pulisci lista"

        dictEn("BatchHotkeyExport") = "ctrl&e          : Extract batch"
        dictIt("BatchHotkeyExport") = "ctrl&e          : Estrai"

        dictEn("BatchHotkeyTheme") = "ctrl&t          : Toggle theme"
        dictIt("BatchHotkeyTheme") = "ctrl&t          : Cambia tema"

        dictEn("BatchHotkeyMenu") = "alt&F1          : Show menu"
        dictIt("BatchHotkeyMenu") = "alt&F1          : Mostra menu"

        dictEn("BatchHotkeyInfo") = "F1              : Show info"
        dictIt("BatchHotkeyInfo") = "F1              : Mostra informazioni"

        ' Errors in batch
        dictEn("BatchErrNoFiles") = "No files to export."
        dictIt("BatchErrNoFiles") = "Nessun file da esportare."

        ' {0} and {1} are String.Format placeholders. Translations must use the same indexes,
        ' because a format string that refers to an index the caller does not pass throws a
        ' FormatException.
        dictEn("BatchErrFile") = "Error on '{0}':" & vbCrLf & "{1}"
        dictIt("BatchErrFile") = "Errore su '{0}':" & vbCrLf & "{1}"

        ' --- Assoc registry ---
        dictEn("AssocP7m") = "P7M signed file"
        dictIt("AssocP7m") = "File firmato P7M"

        ' --- File dialog Filters ---
        dictEn("FilterP7mOnly") = "P7M files (*.p7m)|*.p7m"
        ' File dialog filters use "description|pattern" pairs, so the pipe and the pattern after
        ' it must stay unchanged in every translation.
        dictIt("FilterP7mOnly") = "File P7M (*.p7m)|*.p7m"

        ' --- P7M error messages ---
        dictEn("P7MDetachedError") = "Detached signature: cannot extract content."
        dictIt("P7MDetachedError") = "Firma staccata: impossibile estrarre il contenuto."

        dictEn("P7MFileEmpty") = "The P7M file is empty or unreadable."
        dictIt("P7MFileEmpty") = "Il file P7M è vuoto o illeggibile."

        ' --- Log messages ---
        dictEn("LogErrBatchItem") = "Batch item error: "
        dictIt("LogErrBatchItem") = "Errore elemento batch: "

        dictEn("LogErrFileAssoc") = "Error registering file associations: "
        dictIt("LogErrFileAssoc") = "Errore registrazione associazioni file: "

        dictEn("LogUnhandledException") = "Unhandled exception: "
        dictIt("LogUnhandledException") = "Eccezione non gestita: "

        ' {0} takes the name of the routine that failed. Init's own catch block below formats it
        ' with "Init".
        dictEn("LogErrInContext") = "Error in {0}: "
        dictIt("LogErrInContext") = "Errore in {0}: "

        ' --- Log messages for application initialization ---
        dictEn("LogStartup") = "Application startup"
        dictIt("LogStartup") = "Avvio applicazione"

        dictEn("LogAppReady") = "Application ready"
        dictIt("LogAppReady") = "Applicazione pronta"

        ' --- Auto extraction messages ---
        dictEn("BatchAutoResultAllOk") = "All files extracted successfully. The application will now close."
        dictIt("BatchAutoResultAllOk") = "Tutti i file sono stati estratti con successo. L'applicazione si chiuderà ora."

        dictEn("BatchAutoResultWithErrors") = "Some files failed to extract. Please check the list and try again."
        dictIt("BatchAutoResultWithErrors") = "Alcuni file non sono stati estratti correttamente. Controlla la lista e riprova."

        ' --- Batch logging messages ---
        dictEn("LogBatchStart") = "Batch extraction started"
        dictIt("LogBatchStart") = "Estrazione batch avviata"

        dictEn("LogBatchCompleted") = "Batch extraction completed"
        dictIt("LogBatchCompleted") = "Estrazione batch completata"

        dictEn("LogBatchItemStart") = "Extracting '{0}'"
        dictIt("LogBatchItemStart") = "Estrazione di '{0}'"

        dictEn("LogBatchItemSuccess") = "Extracted '{0}' -> {1}"
        dictIt("LogBatchItemSuccess") = "Estratto '{0}' -> {1}"

        ' --- Update Check Messages ---
        dictEn("UpdateAvailableTitle") = "Update Available"
        dictIt("UpdateAvailableTitle") = "Aggiornamento Disponibile"
        ' {0} receives the new version text. The vbCrLf splits the message into a statement and a
        ' question line.
        dictEn("UpdateAvailableMsg") = "A new version is available: {0}" & vbCrLf & "Do you want to download it?"
        dictIt("UpdateAvailableMsg") = "È disponibile una nuova versione: {0}" & vbCrLf & "Vuoi scaricarla?"

        dictEn("UpdateUpToDateTitle") = "Up to Date"
        dictIt("UpdateUpToDateTitle") = "Aggiornato"
        dictEn("UpdateUpToDateMsg") = "You are already using the latest version ({0})."
        dictIt("UpdateUpToDateMsg") = "Stai già utilizzando la versione più recente ({0})."

        dictEn("MenuCheckUpdate") = "Check for Updates"
        dictIt("MenuCheckUpdate") = "Controlla Aggiornamenti"
        dictEn("UpdateFetchErrorMsg") = "Could not check for updates: {0}"
        dictIt("UpdateFetchErrorMsg") = "Impossibile verificare gli aggiornamenti: {0}"

        ' --- Tutorial Window ---
        dictEn("TutorialWindowTitle") = "Tutorial"
        dictIt("TutorialWindowTitle") = "Tutorial"
        dictEn("TutorialBtnPrevious") = "◀ Previous"
        dictIt("TutorialBtnPrevious") = "◀ Precedente"
        dictEn("TutorialBtnNext") = "Next ▶"
        dictIt("TutorialBtnNext") = "Successivo ▶"
        dictEn("TutorialBtnStart") = "Start using app"
        dictIt("TutorialBtnStart") = "Inizia ad usare l'app"
        dictEn("TutorialChkDontShow") = "Don't show at startup"
        dictIt("TutorialChkDontShow") = "Non mostrare all'avvio"
        dictEn("MenuTutorial") = "Tutorial"
        dictIt("MenuTutorial") = "Tutorial"


        ' Eventually integrate missing keys from Italian dictionary
        Try
            ' Only dictIt is enumerated, so adding entries to dictEn inside the loop is allowed. A
            ' key added to Italian alone will then show Italian text in English mode instead of
            ' the raw key.
            For Each key As String In dictIt.Keys
                If Not dictEn.ContainsKey(key) Then
                    dictEn(key) = dictIt(key)
                End If
            Next
        Catch ex As Exception
            ' This key was stored earlier in Init, so the lookup here succeeds even though
            ' initialisation did not finish.
            LogUtils.Log(String.Format(Strings.GetString("LogErrInContext"), "Init") & ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Gets the localized string for the current culture or falls back to English.
    ''' </summary>
    ''' <param name="key">The resource key.</param>
    ''' <returns>The localized string, or English default, or the key itself if not found.</returns>
    Public Function GetString(ByVal key As String) As String
        ' Lookup order is Italian (only when selected), then English, then the key itself. For
        ' example, in Italian mode "BatchBtnClear" gives "Pulisci", while an unknown key "Foo"
        ' gives "Foo". A Nothing key makes ContainsKey throw ArgumentNullException.
        If currentLang = "it" AndAlso dictIt.ContainsKey(key) Then
            Return dictIt(key)
        ElseIf dictEn.ContainsKey(key) Then
            ' Reached in Italian mode too, when the key is missing from the Italian table.
            Return dictEn(key)
        Else
            ' Returning the key makes a missing entry show up as visible text instead of an
            ' exception. Before Init runs, every call ends here.
            Return key
        End If
    End Function

End Module
