' Holds every piece of user-visible text in Czech, English and German, and returns the one that
' matches the currently selected language. Each text is a private three-entry array in the order
' Czech, English, German, paired with a read-only property that indexes it with the shared
' _LanguageIndex. Changing that one value therefore switches every property at once.
' SetLocalLanguage sets the index from the current culture, the LanguageIndex setter sets it
' directly, and whichever runs last wins. CompanyName is the other shared value: I_Info and
' I_Info2 use it to choose one of three company-specific about texts, and fall back to a generic
' prompt and an empty string when it matches none.
Option Strict Off
Option Explicit On

Imports System.Globalization
Module Language
    '=================================================================================================================================================================
    'Language local settings
    '=================================================================================================================================================================
#Region "Language local settings"
    'Languages
    Private Const NumberOfLanguages As Integer = 2
    ''' <summary>
    ''' Index positions used in every three-entry table below: 0 selects the Czech entry and 1 the
    ''' English one. The German entry sits at position 2, which SetLocalLanguage writes as a plain
    ''' literal.
    ''' </summary>
    Private Const CZ As Integer = 0
    Private Const EN As Integer = 1
    'Language index
    Private _LanguageIndex As Integer = 0
    ''' <summary>
    ''' The setter stores any integer without checking it, and only 0, 1 and 2 match a table entry.
    ''' If 3 is stored, the next read of any H_, E_, N_, S_, M_ or T_ property, or of I_Info, fails
    ''' with an index-out-of-range exception from the array lookup. I_Info2 never indexes a table,
    ''' so it is unaffected.
    ''' </summary>
    Public Property LanguageIndex As Integer
        Get
            Return _LanguageIndex
        End Get
        Set(ByVal Value As Integer)
            _LanguageIndex = Value
        End Set
    End Property
    'Company Name
    Private _CompanyName As String = "None"
    ''' <summary>
    ''' The default "None" matches none of the three company cases in I_Info and I_Info2, so until a
    ''' caller sets this, those return the short connect prompt and an empty string. Nothing and any
    ''' other unmatched string reach the same Case Else branches. The stored value changes nothing
    ''' else in this module.
    ''' </summary>
    Public Property CompanyName As String
        Get
            Return _CompanyName
        End Get
        Set(ByVal Value As String)
            _CompanyName = Value
        End Set
    End Property
    'Version
    Private _Version As String = "v1.04"
    Public ReadOnly Property Version As String
        Get
            Return _Version
        End Get
    End Property
#End Region
    '=================================================================================================================================================================
    'Headers
    '=================================================================================================================================================================
#Region "Headers"
    ''' <summary>
    ''' Like every table in this module, this field has no As clause, so it is typed Object and
    ''' holds a String array. It compiles only because Option Strict is Off. The getter's indexing
    ''' is late bound, and its result is converted back to String on return.
    ''' </summary>
    Private _Indication = {"Příznak", "Indication", "Merkamal"}
    Public ReadOnly Property H_Indication As String
        Get
            Return _Indication(_LanguageIndex)
        End Get
    End Property
    Private _Date = {"Datum", "Date", "Datum"}
    Public ReadOnly Property H_Date As String
        Get
            Return _Date(_LanguageIndex)
        End Get
    End Property
    ''' <summary>
    ''' This header table carries the °C unit in every language. S_Temperature reads a separate
    ''' table without the unit, so the column header and the plain label can be edited
    ''' independently.
    ''' </summary>
    Private _TemperatureUnit = {"Teplota [°C]", "Temperature [°C]", "Temperatur [°C]"}
    Public ReadOnly Property H_Temperature As String
        Get
            Return _TemperatureUnit(_LanguageIndex)
        End Get
    End Property

    Private _Pressure = {"Tlak", "Pressure", "Druck"}
    Public ReadOnly Property H_Pressure As String
        Get
            Return _Pressure(_LanguageIndex)
        End Get
    End Property

    Private _Unit = {"Jednotka", "Unit", "Einheit"}
    Public ReadOnly Property H_Unit As String
        Get
            Return _Unit(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' The entries are identical in all three languages but still number three, so the lookup
    ''' succeeds for every valid index and a translation can be put in place without touching the
    ''' getter. The same holds for _Max, _Leakage, _MinMax and _OK.
    ''' </summary>
    Private _Min = {"MIN", "MIN", "MIN"}
    Public ReadOnly Property H_Min As String
        Get
            Return _Min(_LanguageIndex)
        End Get
    End Property

    Private _Max = {"MAX", "MAX", "MAX"}
    Public ReadOnly Property H_Max As String
        Get
            Return _Max(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' The header text for the leakage value is the same symbol in every language, while
    ''' S_LeakageTest gives the translated name of the test itself.
    ''' </summary>
    Private _Leakage = {"Delta P", "Delta P", "Delta P"}
    Public ReadOnly Property H_Leakage As String
        Get
            Return _Leakage(_LanguageIndex)
        End Get
    End Property

    Private _Speed = {"Rychlost", "Speed", "Geschwindigkeit"}
    Public ReadOnly Property H_Speed As String
        Get
            Return _Speed(_LanguageIndex)
        End Get
    End Property

    Private _Flow = {"Průtok", "Flow", "Durchfluss"}
    Public ReadOnly Property H_Flow As String
        Get
            Return _Flow(_LanguageIndex)
        End Get
    End Property
#End Region
    '=================================================================================================================================================================
    'Errors
    '=================================================================================================================================================================
#Region "Errors"
    ''' <summary>
    ''' Each E_ property returns a complete message in the active language, except _TryAgain and
    ''' _Reload below, which are sentence endings.
    ''' </summary>
    Private _NoRecordSelected = {"Není vybrán žádný záznam.", "There is no record selected.", "Es wurde keine Aufzeichnung ausgewählt"}
    Public ReadOnly Property E_NoRecordSelected As String
        Get
            Return _NoRecordSelected(_LanguageIndex)
        End Get
    End Property

    Private _ChooseRecordsToLoad = {"Vyberte záznamy, které chcete načíst", "Choose the records you wish to load", "Wählen Sie die Aufzeichnungen, die geladen werden sollen."}
    Public ReadOnly Property E_ChooseRecordsToLoad As String
        Get
            Return _ChooseRecordsToLoad(_LanguageIndex)
        End Get
    End Property

    Private _ChooseRecordsToSave = {"Vyberte záznamy, které chcete uložit", "Choose the records you wish to save", "Wählen Sie die Aufzeichnungen, die gespeichert werden sollen."}
    Public ReadOnly Property E_ChooseRecordsToSave As String
        Get
            Return _ChooseRecordsToSave(_LanguageIndex)
        End Get
    End Property

    Private _ChooseRecordToSaveAs = {"Vyberte záznam, který chcete uložit", "Choose record you wish to save", "Wählen Sie die Aufzeichnung, die gespeichert werden soll."}
    Public ReadOnly Property E_ChooseRecordToSaveAs As String
        Get
            Return _ChooseRecordToSaveAs(_LanguageIndex)
        End Get
    End Property

    Private _ManyRecordsSelected = {"Je vybráno příliš mnoho záznamů.", "There is too many records selected", "Es wurden zu viele Aufzeichnungen ausgewählt"}
    Public ReadOnly Property E_ManyRecordsSelected As String
        Get
            Return _ManyRecordsSelected(_LanguageIndex)
        End Get
    End Property

    Private _ChooseOnlyOne = {"Pro volbu 'Uložit jako...' musí být zvolen pouze jeden záznam.", "There must be only one record selected for option 'Save as...'.", "Es kann nur eine Aufzeichnung für die Option ‚Speichern unter...‘ gewählt werden."}
    Public ReadOnly Property E_ChooseOnlyOne As String
        Get
            Return _ChooseOnlyOne(_LanguageIndex)
        End Get
    End Property

    Private _FaultyDataRead = {"Chyba během čtení z paměti dat.", "Error while reading data memory.", "Fehler, während der Speicher gelesen wird."}
    Public ReadOnly Property E_FaultyDataRead As String
        Get
            Return _FaultyDataRead(_LanguageIndex)
        End Get
    End Property

    Private _FaultyFatRead = {"Chyba během čtení z paměti záznamů.", "Error while reading records memory.", "Fehler, während Aufzeichnungen aus dem Speicher gelesen werden."}
    Public ReadOnly Property E_FaultyFatRead As String
        Get
            Return _FaultyFatRead(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' This message has no closing period. Both _TryAgain and _Reload begin with a space and a
    ''' lowercase word, so appending either one turns the text into a single sentence.
    ''' </summary>
    Private _CheckCable = {"Zkontrolujte zda je správně připojen kabel", "Check if the cable is conneced properly", "Prüfen Sie ob das Verbindungskabel richtig verbunden ist"}
    Public ReadOnly Property E_CheckCable As String
        Get
            Return _CheckCable(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' In English, E_CheckCable followed by this text reads as one sentence ending in "and try
    ''' again please."; the Czech and German entries follow the same pattern.
    ''' </summary>
    Private _TryAgain = {" a zkuste to prosím znovu.", " and try again please.", " und versuchen Sie es bitte erneut."}
    Public ReadOnly Property E_TryAgain As String
        Get
            Return _TryAgain(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' This is the alternative ending to E_CheckCable. It produces one sentence that tells the user
    ''' to reload the record list with the F5 key instead of simply retrying.
    ''' </summary>
    Private _Reload = {" a znovu načtěte seznam záznamů stiskem klávesy F5.", " and reload records list by pressing F5 key.", " und laden Sie die Aufzeichnungsliste mit F5 neu."}
    Public ReadOnly Property E_Reload As String
        Get
            Return _Reload(_LanguageIndex)
        End Get
    End Property

    Private _NoDevice = {"Zařízení bylo odpojeno.", "Device has been disconnected.", "Verbindung zum Messgerät wurde getrennt."}
    Public ReadOnly Property E_NoDevice As String
        Get
            Return _NoDevice(_LanguageIndex)
        End Get
    End Property

    Private _NoPath = {"Není zvolena žádná složka.", "There is no folder selected.", "Es wurde kein Ordner ausgewählt."}
    Public ReadOnly Property E_NoPath As String
        Get
            Return _NoPath(_LanguageIndex)
        End Get
    End Property

    Private _SelectPath = {"Zvolte složku pro ukládání souboru", "Select folder for saving files", "Wählen Sie einen Ordner um Dateien zu speichern"}
    Public ReadOnly Property E_SelectPath As String
        Get
            Return _SelectPath(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' ChrW(13) &amp; ChrW(10) is a carriage return followed by a line feed. Two of them in a row
    ''' leave an empty line between the failure sentence and the retry request, in each language.
    ''' </summary>
    Private _Unexpected = {"Vykonání operace se nezdařilo." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Zkuste to prosím znovu.", "Operation was Not completed successfully." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Try again please", "Der Vorgang wurde nicht erfolgreich beendet." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Bitte versuchen Sie es erneut."}
    Public ReadOnly Property E_Unexpected As String
        Get
            Return _Unexpected(_LanguageIndex)
        End Get
    End Property
#End Region
    '=================================================================================================================================================================
    'Notifications
    '=================================================================================================================================================================
#Region "Notifications"
    ''' <summary>
    ''' This uses the same double line break as _Unexpected, putting the question first and the
    ''' data-loss warning below an empty line. It is written as a yes/no question, which the N_Yes
    ''' and N_No captions can answer.
    ''' </summary>
    Private _DifferentDevice = {"Byl připojen jiný měřák. Přejete si jej inicializovat?" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Inicializací se smažou všechna neuložená data v paměti programu!", "Different meter was connected. Do you want initialize it?" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Initializing will erase all unsaved data in program memory!", "Ein anderes Druckmessgerät wurde verbunden. Möchten Sie dieses Gerät initialisieren?" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Eine neue Initialisierung löscht sämtliche ungespeicherte Daten im Programm"}
    Public ReadOnly Property N_DifferentDevice As String
        Get
            Return _DifferentDevice(_LanguageIndex)
        End Get
    End Property

    Private _EraseData = {"Opravdu chcete VYMAZAT všechna data?", "Do you really want to ERASE all data?", "Möchten Sie sämtliche Daten LÖSCHEN?"}
    Public ReadOnly Property N_EraseData As String
        Get
            Return _EraseData(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' These short button captions follow the same indexing as every other table, so a dialog built
    ''' from N_Yes, N_No and N_OK switches language along with the rest of the text.
    ''' </summary>
    Private _Yes = {"Ano", "Yes", "Ja"}
    Public ReadOnly Property N_Yes As String
        Get
            Return _Yes(_LanguageIndex)
        End Get
    End Property

    Private _No = {"Ne", "No", "Nein"}
    Public ReadOnly Property N_No As String
        Get
            Return _No(_LanguageIndex)
        End Get
    End Property

    Private _OK = {"OK", "OK", "OK"}
    Public ReadOnly Property N_OK As String
        Get
            Return _OK(_LanguageIndex)
        End Get
    End Property
#End Region
    '=================================================================================================================================================================
    'Strings
    '=================================================================================================================================================================
#Region "Strings"
    Private _Connecting = {"Navazání spojení...", "Establishing connection...", "Verbindung wird hergestellt..."}
    Public ReadOnly Property S_Connecting As String
        Get
            Return _Connecting(_LanguageIndex)
        End Get
    End Property

    Private _Displaying = {"Načítání dat...", "Loading data...", "Lade Daten..."}
    Public ReadOnly Property S_Displaying As String
        Get
            Return _Displaying(_LanguageIndex)
        End Get
    End Property

    Private _Downloading = {"Stahování dat...", "Downloading data...", "Datendownlaod..."}
    Public ReadOnly Property S_Downloading As String
        Get
            Return _Downloading(_LanguageIndex)
        End Get
    End Property

    Private _Temperature = {"Teplota", "Temperature", "Temperatur"}
    Public ReadOnly Property S_Temperature As String
        Get
            Return _Temperature(_LanguageIndex)
        End Get
    End Property

    Private _MinMax = {"MIN/MAX", "MIN/MAX", "MIN/MAX"}
    Public ReadOnly Property S_MinMax As String
        Get
            Return _MinMax(_LanguageIndex)
        End Get
    End Property

    Private _LeakageTest = {"Test netěsnosti", "Leakage test", "Lecktest"}
    Public ReadOnly Property S_LeakageTest As String
        Get
            Return _LeakageTest(_LanguageIndex)
        End Get
    End Property

    Private _SpeedFlow = {"Rychlost/Průtok", "Speed/Flow", "Geschwindigkeit/Durchfluss"}
    Public ReadOnly Property S_SpeedFlow As String
        Get
            Return _SpeedFlow(_LanguageIndex)
        End Get
    End Property

    Private _None = {"Žádná", "None", "Keine"}
    Public ReadOnly Property S_None As String
        Get
            Return _None(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' Each of these status labels ends with a colon and trailing space, so a value can be appended
    ''' directly. The Czech entry carries three trailing spaces and the other two carry one, so the
    ''' gap before the value differs by language.
    ''' </summary>
    Private _MemoryUsage = {"Využití paměti:   ", "Memory usage: ", "Genutzer Speicher: "}
    Public ReadOnly Property S_MemoryUsage As String
        Get
            Return _MemoryUsage(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' This label pairs with T_NumberOfRecords further down, which gives the longer descriptive
    ''' sentence for the same value.
    ''' </summary>
    Private _NumberOfRecords = {"Počet záznamů: ", "Number of records: ", "Anzahl der Aufzeichnungen: "}
    Public ReadOnly Property S_NumberOfRecords As String
        Get
            Return _NumberOfRecords(_LanguageIndex)
        End Get
    End Property

    Private _Scanning = {"Hledání...", "Scanning...", "Suche..."}
    Public ReadOnly Property S_Scanning As String
        Get
            Return _Scanning(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' Like _MemoryUsage, this label ends in ": " so the name of the selected function can be
    ''' appended straight after it.
    ''' </summary>
    Private _SelectedFunction = {"Zvolená funkce: ", "Selected function: ", "Ausgewählte Funktion: "}
    Public ReadOnly Property S_SelectedFunction As String
        Get
            Return _SelectedFunction(_LanguageIndex)
        End Get
    End Property
#End Region
    '=================================================================================================================================================================
    'Menu
    '=================================================================================================================================================================
#Region "Menu"
    Private _Device = {"Zařízení", "Device", "Gerät"}
    Public ReadOnly Property M_Device As String
        Get
            Return _Device(_LanguageIndex)
        End Get
    End Property

    Private _Refresh = {"Aktualizovat záznamy", "Refresh records", "Aktualisiere Aufzeichnungen"}
    Public ReadOnly Property M_Refresh As String
        Get
            Return _Refresh(_LanguageIndex)
        End Get
    End Property

    Private _EraseMemory = {"Vymazat paměť", "Erase memory", "Lösche Speicher"}
    Public ReadOnly Property M_EraseMemory As String
        Get
            Return _EraseMemory(_LanguageIndex)
        End Get
    End Property

    Private _Exit = {"Konec", "Exit", "Beenden"}
    Public ReadOnly Property M_Exit As String
        Get
            Return _Exit(_LanguageIndex)
        End Get
    End Property

    Private _Settings = {"Nastavení", "Settings", "Einstellungen"}
    Public ReadOnly Property M_Settings As String
        Get
            Return _Settings(_LanguageIndex)
        End Get
    End Property

    Private _DataView = {"Zobrazení dat", "Data format", "Datenformat"}
    Public ReadOnly Property M_DataView As String
        Get
            Return _DataView(_LanguageIndex)
        End Get
    End Property

    Private _Simple = {"Jednoduché", "Simple", "Einfach"}
    Public ReadOnly Property M_Simple As String
        Get
            Return _Simple(_LanguageIndex)
        End Get
    End Property

    Private _Detailed = {"Detailní", "Detailed", "Detailiert"}
    Public ReadOnly Property M_Detailed As String
        Get
            Return _Detailed(_LanguageIndex)
        End Get
    End Property

    Private _AboutApplication = {"O aplikaci", "About", "Über"}
    Public ReadOnly Property M_AboutApplication As String
        Get
            Return _AboutApplication(_LanguageIndex)
        End Get
    End Property

    Private _Record = {"Záznam", "Record", "Aufzeichnung"}
    Public ReadOnly Property M_Record As String
        Get
            Return _Record(_LanguageIndex)
        End Get
    End Property

    Private _Load = {"Načíst", "Load", "Laden"}
    Public ReadOnly Property M_Load As String
        Get
            Return _Load(_LanguageIndex)
        End Get
    End Property

    Private _Save = {"Uložit", "Save", "Speichern"}
    Public ReadOnly Property M_Save As String
        Get
            Return _Save(_LanguageIndex)
        End Get
    End Property

    Private _SaveAs = {"Uložit jako...", "Save as...", "Speichern unter..."}
    Public ReadOnly Property M_SaveAs As String
        Get
            Return _SaveAs(_LanguageIndex)
        End Get
    End Property

    Private _Language = {"Jazyk", "Language", "Sprache"}
    Public ReadOnly Property M_Language As String
        Get
            Return _Language(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' Each language name is itself translated into the active language rather than written in its
    ''' own. With index 1, M_German returns "German", and with index 2 it returns "Deutsch".
    ''' </summary>
    Private _Czech = {"Čeština", "Czech", "Tschechisch"}
    Public ReadOnly Property M_Czech As String
        Get
            Return _Czech(_LanguageIndex)
        End Get
    End Property

    Private _English = {"Angličtina", "English", "Englisch"}
    Public ReadOnly Property M_English As String
        Get
            Return _English(_LanguageIndex)
        End Get
    End Property

    Private _German = {"Němčina", "German", "Deutsch"}
    Public ReadOnly Property M_German As String
        Get
            Return _German(_LanguageIndex)
        End Get
    End Property
#End Region
    '=================================================================================================================================================================
    'Info
    '=================================================================================================================================================================
#Region "Info"
    ''' <summary>
    ''' This is the fallback text for I_Info when CompanyName matches none of the known companies.
    ''' It starts with a line break, like the company-specific texts, so the prompt sits on the
    ''' second line.
    ''' </summary>
    Private _Info = {ChrW(13) & ChrW(10) & "Připojte měřák k počítači.", ChrW(13) & ChrW(10) & "Connect metter to PC.", ChrW(13) & ChrW(10) & "Bitte verbinden Sie das Gerät mit Computer."}
    ''' <summary>
    ''' The table is chosen by CompanyName first, and the entry within it by LanguageIndex. For
    ''' example, a recognized company with index 2 gives that company's German about text. One
    ''' company is listed under two spellings, so either one selects it, and any other name falls
    ''' back to _Info in the active language.
    ''' </summary>
    Public ReadOnly Property I_Info As String
        Get
            ' Every branch of the Select Case, including Case Else, assigns this variable, so the
            ' Return never sees it unset.
            Dim RtnValue As String

            Select Case CompanyName
                Case "CALRALIA"
                    RtnValue = _InfoCALRALIA(LanguageIndex)
                Case "MITEZA"
                    RtnValue = _InfoMITEZA(LanguageIndex)
                Case "Evnoren", "EVNOREN"
                    RtnValue = _InfoEvnoren(LanguageIndex)
                Case Else
                    RtnValue = _Info(LanguageIndex)
            End Select

            Return RtnValue
        End Get
    End Property

    Private _InfoEvnoren = {ChrW(13) & ChrW(10) & "Jméno produktu:" & ChrW(13) & ChrW(10) & "Verze:" & ChrW(13) & ChrW(10) & "Jméno společnosti:" & ChrW(13) & ChrW(10) & "Copyright: " & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Popis:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Utilita pro zpracování dat uložených v paměti dataloggeru DMS." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "------------------------------------------------------------------" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Kontakt:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Northwind s.r.o." & ChrW(13) & ChrW(10) & "Průmyslová 1" & ChrW(13) & ChrW(10) & "100 00 Praha" & ChrW(13) & ChrW(10) & "Česká republika" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "IČO: 00000000" & ChrW(13) & ChrW(10) & "DIČ: CZ00000000" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "www.northwind.example" & ChrW(13) & ChrW(10), ChrW(13) & ChrW(10) & "Product name:" & ChrW(13) & ChrW(10) & "Version:" & ChrW(13) & ChrW(10) & "Company name:" & ChrW(13) & ChrW(10) & "Copyright: " & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Description:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Utility for processing data saved in DMS datalogger memory." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "------------------------------------------------------------------" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Contact:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Northwind s.r.o." & ChrW(13) & ChrW(10) & "Průmyslová 1" & ChrW(13) & ChrW(10) & "100 00 Praha" & ChrW(13) & ChrW(10) & "Czech Republic" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "IČO: 00000000" & ChrW(13) & ChrW(10) & "DIČ: CZ00000000" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "www.northwind.example" & ChrW(13) & ChrW(10), ChrW(13) & ChrW(10) & "Produktname:" & ChrW(13) & ChrW(10) & "Version:" & ChrW(13) & ChrW(10) & "Firmenname:" & ChrW(13) & ChrW(10) & "Urheberrechte:  " & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Beschreibung:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Ein Dienstprogramm zur Verarbeitung von Daten, die im DMS-Datenlogger gespeichert sind." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "------------------------------------------------------------------" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Kontakt:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Northwind s.r.o." & ChrW(13) & ChrW(10) & "Průmyslová 1" & ChrW(13) & ChrW(10) & "100 00 Praha" & ChrW(13) & ChrW(10) & "Tschechische Republik" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "IČO: 00000000" & ChrW(13) & ChrW(10) & "DIČ: CZ00000000" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "www.northwind.example" & ChrW(13) & ChrW(10)}

    ''' <summary>
    ''' This text has the same layout and language order as the table above. It differs only in the
    ''' device named in the description and in the contact block, and I_Info selects it through its
    ''' own CompanyName case.
    ''' </summary>
    Private _InfoMITEZA = {ChrW(13) & ChrW(10) & "Jméno produktu:" & ChrW(13) & ChrW(10) & "Verze:" & ChrW(13) & ChrW(10) & "Jméno společnosti:" & ChrW(13) & ChrW(10) & "Copyright: " & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Popis:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Utilita pro zpracování dat uložených v paměti dataloggeru MITEZA-PDA." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "------------------------------------------------------------------" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Kontakt:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Fabrikam Messtechnik GmbH" & ChrW(13) & ChrW(10) & "Beispielweg 1" & ChrW(13) & ChrW(10) & "12345 Musterstadt" & ChrW(13) & ChrW(10) & "Německo" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Tel.: +49 (0)0000 / 000 000" & ChrW(13) & ChrW(10) & "Email: info@fabrikam.example" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "www.fabrikam.example" & ChrW(13) & ChrW(10), ChrW(13) & ChrW(10) & "Product name:" & ChrW(13) & ChrW(10) & "Version:" & ChrW(13) & ChrW(10) & "Company name:" & ChrW(13) & ChrW(10) & "Copyright:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Description:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Utility for processing data saved in MITEZA-PDA datalogger memory." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "------------------------------------------------------------------" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Contact:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Fabrikam Messtechnik GmbH" & ChrW(13) & ChrW(10) & "Beispielweg 1" & ChrW(13) & ChrW(10) & "12345 Musterstadt" & ChrW(13) & ChrW(10) & "Germany" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Tel.: +49 (0)0000 / 000 000" & ChrW(13) & ChrW(10) & "Email: info@fabrikam.example" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "www.fabrikam.example" & ChrW(13) & ChrW(10), ChrW(13) & ChrW(10) & "Produktname:" & ChrW(13) & ChrW(10) & "Version:" & ChrW(13) & ChrW(10) & "Firmenname:" & ChrW(13) & ChrW(10) & "Urheberrechte:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Beschreibung:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Ein Dienstprogramm zur Verarbeitung von Daten, die im MITEZA-PDA-Datenlogger gespeichert sind." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "------------------------------------------------------------------" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Kontakt:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Fabrikam Messtechnik GmbH" & ChrW(13) & ChrW(10) & "Beispielweg 1" & ChrW(13) & ChrW(10) & "12345 Musterstadt" & ChrW(13) & ChrW(10) & "Deutschland" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Tel.: +49 (0)0000 / 000 000" & ChrW(13) & ChrW(10) & "Email: info@fabrikam.example" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "www.fabrikam.example" & ChrW(13) & ChrW(10)}

    ''' <summary>
    ''' This third table has the same structure: four empty labels, a description naming the device,
    ''' a separator and a contact block. There is one entry per language, indexed the same way as
    ''' all other tables.
    ''' </summary>
    Private _InfoCALRALIA = {ChrW(13) & ChrW(10) & "Jméno produktu:" & ChrW(13) & ChrW(10) & "Verze:" & ChrW(13) & ChrW(10) & "Jméno společnosti:" & ChrW(13) & ChrW(10) & "Copyright: " & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Popis:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Utilita pro zpracování dat uložených v paměti dataloggeru DPM." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "------------------------------------------------------------------" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Kontakt:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Tailspin Prüftechnik GmbH" & ChrW(13) & ChrW(10) & "Musterstraße 10" & ChrW(13) & ChrW(10) & "54321 Beispielstadt" & ChrW(13) & ChrW(10) & "Německo" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Tel.: +49 (0) 0000 / 0000 – 0" & ChrW(13) & ChrW(10) & "Email: info@tailspin.example" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "www.tailspin.example" & ChrW(13) & ChrW(10), ChrW(13) & ChrW(10) & "Product name:" & ChrW(13) & ChrW(10) & "Version:" & ChrW(13) & ChrW(10) & "Company name:" & ChrW(13) & ChrW(10) & "Copyright:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Description:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Utility for processing data saved in DPM datalogger memory." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "------------------------------------------------------------------" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Contact:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Tailspin Prüftechnik GmbH" & ChrW(13) & ChrW(10) & "Musterstraße 10" & ChrW(13) & ChrW(10) & "54321 Beispielstadt" & ChrW(13) & ChrW(10) & "Germany" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Tel.: +49 (0) 0000 / 0000 – 0" & ChrW(13) & ChrW(10) & "Email: info@tailspin.example" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "www.tailspin.example" & ChrW(13) & ChrW(10), ChrW(13) & ChrW(10) & "Produktname:" & ChrW(13) & ChrW(10) & "Version:" & ChrW(13) & ChrW(10) & "Firmenname:" & ChrW(13) & ChrW(10) & "Urheberrechte:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Beschreibung:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Ein Dienstprogramm zur Verarbeitung von Daten, die im DPM-Datenlogger gespeichert sind." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "------------------------------------------------------------------" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Kontakt:" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Tailspin Prüftechnik GmbH" & ChrW(13) & ChrW(10) & "Musterstraße 10" & ChrW(13) & ChrW(10) & "54321 Beispielstadt" & ChrW(13) & ChrW(10) & "Deutschland" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "Tel.: +49 (0) 0000 / 0000 – 0" & ChrW(13) & ChrW(10) & "Email: info@tailspin.example" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "www.tailspin.example" & ChrW(13) & ChrW(10)}

    Private _InfoEvnoren2 = ChrW(13) & ChrW(10) & "Datalogger Downloader" & ChrW(13) & ChrW(10) & _Version & ChrW(13) & ChrW(10) & "Northwind s.r.o." & ChrW(13) & ChrW(10) & "©2014 Northwind s.r.o." & ChrW(13) & ChrW(10)
    Private _InfoMITEZA2 = ChrW(13) & ChrW(10) & "Datalogger Downloader" & ChrW(13) & ChrW(10) & _Version & ChrW(13) & ChrW(10) & "Fabrikam Messtechnik GmbH" & ChrW(13) & ChrW(10) & "©2018 Fabrikam Messtechnik GmbH" & ChrW(13) & ChrW(10)
    Private _InfoCALRALIA2 = ChrW(13) & ChrW(10) & "Datalogger Downloader" & ChrW(13) & ChrW(10) & _Version & ChrW(13) & ChrW(10) & "Tailspin Prüftechnik GmbH" & ChrW(13) & ChrW(10) & "©2022 Tailspin Prüftechnik GmbH" & ChrW(13) & ChrW(10)
    ''' <summary>
    ''' This property chooses by CompanyName with the same cases as I_Info but never reads the
    ''' language index. For an unrecognized company it returns an empty string, which goes with the
    ''' short connect prompt that I_Info returns in that case.
    ''' </summary>
    Public ReadOnly Property I_Info2 As String
        Get
            Select Case CompanyName
                Case "CALRALIA"
                    Return _InfoCALRALIA2
                Case "MITEZA"
                    Return _InfoMITEZA2
                Case "Evnoren", "EVNOREN"
                    Return _InfoEvnoren2
                Case Else
                    Return ""
            End Select
        End Get
    End Property

#End Region
    '=================================================================================================================================================================
    'Tips
    '=================================================================================================================================================================
#Region "Tips"
    ''' <summary>
    ''' These T_ properties return longer descriptive sentences for the status values whose short
    ''' labels are in the Strings section. They use the same three-language indexing as every other
    ''' table.
    ''' </summary>
    Private _TNumberOfRecords = {"Počet záznamů v paměti dataloggeru.", "Number of records in datalogger memory.", "Anzahl der Aufzeichnungen im Datenlogger"}
    Public ReadOnly Property T_NumberOfRecords As String
        Get
            Return _TNumberOfRecords(_LanguageIndex)
        End Get
    End Property

    Private _TMemoryUsage = {"Využití paměti dataloggeru.", "Datalogger memory usage.", "Genutzer Datenloggerspeicher"}
    Public ReadOnly Property T_MemoryUsage As String
        Get
            Return _TMemoryUsage(_LanguageIndex)
        End Get
    End Property

    Private _TFunction = {"Zvolená funkce v aktuálním záznamu.", "Selected Function In current record.", "Ausgewählte Funktion in aktueller Aufzeichnung"}
    Public ReadOnly Property T_Function As String
        Get
            Return _TFunction(_LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' This is the description of the folder where data files are saved. It matches the wording of
    ''' E_NoPath and E_SelectPath, which handle the case where no folder is chosen yet.
    ''' </summary>
    Private _TFolder = {"Uživatelem zvolená složka pro ukládání dat.", "User defined folder to save data.", "Benutzerdefinierter Ordner um Daten zu speichern"}
    Public ReadOnly Property T_Folder As String
        Get
            Return _TFolder(_LanguageIndex)
        End Get
    End Property
#End Region
    '=================================================================================================================================================================
    'Methods
    '=================================================================================================================================================================
#Region "Methods"
    'Sets Language index based on computer settings
    'Default language is english
    Public Sub SetLocalLanguage()
        ' The match is on CultureInfo.CurrentCulture.Name, the full specific name of the current
        ' formatting culture, not the UI culture. A machine with German regional settings
        ' therefore gets German even if Windows itself runs in another language. The method writes
        ' the field directly, replacing any index set earlier through LanguageIndex.
        Select Case CultureInfo.CurrentCulture.Name
            ' Slovak is grouped with Czech, so both "sk-SK" and "cs-CZ" give index 0.
            Case "cs-CZ", "sk-SK"
                _LanguageIndex = CZ
            ' Only these five exact German culture names select index 2. For example, "de-CH"
            ' gives 2, but any German-speaking culture not in this list falls to English.
            Case "de-DE", "de-AT", "de-CH", "de-LI", "de-LU"
                _LanguageIndex = 2
            ' Everything else gets English (index 1), for example "en-GB", "fr-FR" or the
            ' invariant culture with its empty name. This keeps the index within the valid range
            ' whatever the machine's culture is.
            Case Else
                _LanguageIndex = EN
        End Select
    End Sub
#End Region
End Module
