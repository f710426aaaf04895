Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

<WebService(Namespace:="http://calnenex.com/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class ProbeInsert
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Default data source name. Every web method replaces it with the DSN appSetting from
    ''' Web.config when that setting is non-empty, before any database component is configured.
    ''' </summary>
    Private m_DSN As String = "Mugshot"
    Private m_DBUsername As String = "PELLETO"
    Private m_DBPassword As String = "<DB_PASSWORD>"


    ''' <summary>
    ''' Stores the probe bytes as a JPEG image object, then registers that object as a probe of
    ''' session SSID through the FR component. The caller gets only a status string: "OK", a plain
    ''' validation message, or text starting with "ERROR: ".
    ''' </summary>
    <WebMethod()> _
    Public Function AddProbe( _
    ByVal Site As String, _
    ByVal UserName As String, _
    ByVal SSID As String, _
    ByVal Probe() As Byte _
        ) As String

        Dim lErr As Integer
        Dim sErrLocn As String
        Dim FPID As String
        Dim OID As String
        Dim sObject As String
        Dim lFPID As String

        AddProbe = "ERROR: UNKNOWN"
        ' From here on, any runtime error jumps to ReturnError, which reports the step label last
        ' stored in sErrLocn together with the error description, so each step sets sErrLocn
        ' before it runs.
        On Error GoTo ReturnError

        sErrLocn = ""

        '---------------------------------------------------------------
        ' create and initialize the ObjectDB Component
        '---------------------------------------------------------------
        sErrLocn = "Reading Web.config"
        Dim sDSN As String
        sDSN = System.Configuration.ConfigurationManager.AppSettings.Item("DSN")
        ' Len of a missing setting is 0, so without a DSN entry the default data source name is
        ' kept.
        If Len(sDSN) > 0 Then m_DSN = sDSN

        sErrLocn = "Checking SSID"
        ' Checks run in a fixed order (SSID, Site, UserName, probe size), and only the first
        ' failure is reported. These messages carry no "ERROR: " prefix, so any reply other than
        ' "OK" has to be treated as a failure.
        If Len(SSID) <= 0 Then
            AddProbe = "Please fill in SS_ID."
            Exit Function
        End If
        sErrLocn = "Checking Site"
        If Len(Site) <= 0 Then
            AddProbe = "Please fill in Site."
            Exit Function
        End If
        sErrLocn = "Checking UserName"
        If Len(UserName) <= 0 Then
            AddProbe = "Please fill in UserName."
            Exit Function
        End If

        sErrLocn = "Checking Probe size"
        ' UBound minus LBound is one less than the element count, so arrays of three or fewer
        ' bytes are rejected: a 0..2 array gives 2 and fails, while a 0..3 array gives 3 and
        ' passes. A Nothing array makes UBound raise an error, which lands in ReturnError under
        ' "Checking Probe size".
        If UBound(Probe) - LBound(Probe) <= &H2 Then
            AddProbe = "Please fill in Probe data."
            Exit Function
        End If

        sErrLocn = "Setting up ObjectDB Component"
        Dim objDB As PMObjectDB.clsPMObjectDB
        objDB = New PMObjectDB.clsPMObjectDB
        With objDB
            .DSN = m_DSN
            .DBUserName = m_DBUsername
            .DBPassword = m_DBPassword
            .Site = Site
            .UserName = UserName
        End With

        sErrLocn = "Inserting Probe in database"
        ' The bytes are stored as an image with format JPEG and subformat JFIF without any check
        ' of their content. The OID variable given to this call is the one passed to ProbeAdd
        ' below to tie the image to the session.
        lErr = objDB.InsertLlNoSecurity(Probe, "Image", "Retrievable", "DigitalCamera", "File", "JPEG", "JFIF", 0, sObject, "", "", 0, 0, "", OID)
        If (lErr <> 0) Then
            AddProbe = "ERROR: " & objDB.LastError
            Exit Function
        End If

        '---------------------------------------------------------------
        ' create and initialize the FRDB Component
        '---------------------------------------------------------------
        sErrLocn = "Setting up FR DB Component"
        Dim objDBF As PMFRDB.clsPMFRDB
        objDBF = New PMFRDB.clsPMFRDB
        With objDBF
            .DSN = m_DSN
            .DBUserName = m_DBUsername
            .DBPassword = m_DBPassword
            .Site = Site
            .UserName = UserName
        End With

        sErrLocn = "Adding Probe"
        ' Creates the probe record for SSID pointing at the stored object. lFPID and FPID go no
        ' further than this call; the caller receives only the status string.
        lErr = objDBF.ProbeAdd(SSID, OID, lFPID, FPID)
        If (lErr <> 0) Then
            AddProbe = "ERROR: " & objDBF.LastError
            Exit Function
        End If

        sErrLocn = "Returning"
        AddProbe = "OK"
        Exit Function

ReturnError:
        ' The reply names the step that was running, for example "ERROR: Checking Probe size - "
        ' followed by the runtime error text.
        AddProbe = "ERROR: " & sErrLocn & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Fetches a stored object by OID and hands its first data item back through the ByRef Image
    ''' array. The result string follows the same "OK" / plain message / "ERROR: " convention as
    ''' AddProbe.
    ''' </summary>
    <WebMethod()> _
    Public Function RetrieveImage( _
    ByVal Site As String, _
    ByVal UserName As String, _
    ByVal OID As String, _
    ByRef Image() As Byte _
    ) As String

        Dim lErr As Integer
        Dim sErrLocn As String
        Dim vDictionaries() As String
        Dim vFormats() As String
        Dim vData() As Object
        Dim lDataCnt As Integer

        RetrieveImage = "ERROR: UNKNOWN"
        On Error GoTo ReturnError

        sErrLocn = ""

        '---------------------------------------------------------------
        ' create and initialize the ObjectDB Component
        '---------------------------------------------------------------
        sErrLocn = "Reading Web.config"
        Dim sDSN As String
        sDSN = System.Configuration.ConfigurationManager.AppSettings.Item("DSN")
        If Len(sDSN) > 0 Then m_DSN = sDSN

        sErrLocn = "Checking OID"
        If Len(OID) <= 0 Then
            RetrieveImage = "Please fill in OID."
            Exit Function
        End If
        sErrLocn = "Checking Site"
        If Len(Site) <= 0 Then
            RetrieveImage = "Please fill in Site."
            Exit Function
        End If
        sErrLocn = "Checking UserName"
        If Len(UserName) <= 0 Then
            RetrieveImage = "Please fill in UserName."
            Exit Function
        End If

        sErrLocn = "Setting up ObjectDB Component"
        Dim objDB As PMObjectDB.clsPMObjectDB
        objDB = New PMObjectDB.clsPMObjectDB
        With objDB
            .DSN = m_DSN
            .DBUserName = m_DBUsername
            .DBPassword = m_DBPassword
            .Site = Site
            .UserName = UserName
        End With

        ' sErrLocn is not changed before this call, so a runtime error while retrieving or copying
        ' the data is reported as "Setting up ObjectDB Component".
        lErr = objDB.Retrieve(OID, vDictionaries, vFormats, vData, lDataCnt)
        If (lErr <> 0) Then
            RetrieveImage = "ERROR: " & objDB.LastError
            Exit Function
        End If

        ' A successful lookup with no data items is reported as "Image not found." without the
        ' "ERROR: " prefix, and Image is left as the caller passed it.
        If lDataCnt < 1 Then
            RetrieveImage = "Image not found."
            Exit Function
        End If

        Dim lSz As Integer
        lSz = UBound(vData(0)) + 1
        ReDim Image(lSz)
        ' Only the first data item is returned, even when lDataCnt is larger. vData(0) is an
        ' Object, so it must hold a byte array or the conversion raises a runtime error that goes
        ' to ReturnError.
        Image = vData(0)

        sErrLocn = "Returning"
        RetrieveImage = "OK"
        Exit Function

ReturnError:
        RetrieveImage = "ERROR: " & sErrLocn & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Stores a JPG or BMP image without tying it to any session. It returns the object id produced
    ''' by InsertLlNoSecurity through the ByRef OID parameter.
    ''' </summary>
    <WebMethod()> _
    Public Function SaveImage( _
    ByVal Site As String, _
    ByVal UserName As String, _
    ByVal ImageType As String, _
    ByVal Image() As Byte, _
    ByRef OID As String _
        ) As String

        Dim lErr As Integer
        Dim sErrLocn As String
        Dim sDictionary As String

        SaveImage = "ERROR: UNKNOWN"
        On Error GoTo ReturnError

        sErrLocn = ""

        '---------------------------------------------------------------
        ' create and initialize the ObjectDB Component
        '---------------------------------------------------------------
        sErrLocn = "Reading Web.config"
        Dim sDSN As String
        sDSN = System.Configuration.ConfigurationManager.AppSettings.Item("DSN")
        If Len(sDSN) > 0 Then m_DSN = sDSN

        sErrLocn = "Checking ImageType"
        If Len(ImageType) <= 0 Then
            SaveImage = "Please fill in ImageType."
            Exit Function
        End If
        ' Only "JPG" and "BMP" pass. The empty case is caught first so it gets its own message,
        ' and any other value, such as "PNG", is echoed back in the reply.
        Select Case ImageType
            Case "JPG", "BMP"
            Case Else
                SaveImage = "Unrecognized image type '" & ImageType & "'."
                Exit Function
        End Select
        sErrLocn = "Checking Site"
        If Len(Site) <= 0 Then
            SaveImage = "Please fill in Site."
            Exit Function
        End If
        sErrLocn = "Checking UserName"
        If Len(UserName) <= 0 Then
            SaveImage = "Please fill in UserName."
            Exit Function
        End If

        sErrLocn = "Checking Image size"
        ' Same three-byte minimum as AddProbe: an array with indices 0..2 is rejected, and one
        ' with 0..3 is stored.
        If UBound(Image) - LBound(Image) <= &H2 Then
            SaveImage = "Please fill in Image data."
            Exit Function
        End If

        sErrLocn = "Setting up ObjectDB Component"
        Dim objDB As PMObjectDB.clsPMObjectDB
        objDB = New PMObjectDB.clsPMObjectDB
        With objDB
            .DSN = m_DSN
            .DBUserName = m_DBUsername
            .DBPassword = m_DBPassword
            .Site = Site
            .UserName = UserName
        End With

        sErrLocn = "Inserting Probe in database"
        ' JPG images are tagged with format JPEG and subformat JFIF, and BMP images with format
        ' NONE and subformat BMP. Every other argument is identical, so both calls must be kept in
        ' step when the insert call changes.
        If ImageType = "JPG" Then
            lErr = objDB.InsertLlNoSecurity(Image, "Image", "Retrievable", "DigitalCamera", "File", "JPEG", "JFIF", 0, sDictionary, "", "", 0, 0, "", OID)
        Else
            lErr = objDB.InsertLlNoSecurity(Image, "Image", "Retrievable", "DigitalCamera", "File", "NONE", "BMP", 0, sDictionary, "", "", 0, 0, "", OID)
        End If
        If (lErr <> 0) Then
            SaveImage = "ERROR: " & objDB.LastError
            Exit Function
        End If

        sErrLocn = "Returning"
        SaveImage = "OK"
        Exit Function

ReturnError:
        SaveImage = "ERROR: " & sErrLocn & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Registers an already stored object OID as a probe. In Mode ADD it adds a new probe to
    ''' session SSID; in Mode REPLACE it repoints existing probe FPID. It then records the four eye
    ''' coordinates against the resulting probe id.
    ''' </summary>
    <WebMethod()> _
    Public Function AddProbeById( _
    ByVal Site As String, _
    ByVal UserName As String, _
    ByVal Mode As String, _
    ByVal SSID As String, _
    ByVal FPID As String, _
    ByVal OID As String, _
    ByVal BMPOID As String, _
    ByVal LeftEyeX As Integer, _
    ByVal LeftEyeY As Integer, _
    ByVal RightEyeX As Integer, _
    ByVal RightEyeY As Integer _
        ) As String

        Dim lErr As Integer
        Dim sErrLocn As String
        Dim lFPID As String
        Dim sNewFPID As String

        AddProbeById = "ERROR: UNKNOWN"
        On Error GoTo ReturnError

        sErrLocn = ""

        '---------------------------------------------------------------
        ' create and initialize the ObjectDB Component
        '---------------------------------------------------------------
        sErrLocn = "Reading Web.config"
        Dim sDSN As String
        sDSN = System.Configuration.ConfigurationManager.AppSettings.Item("DSN")
        If Len(sDSN) > 0 Then m_DSN = sDSN

        sErrLocn = "Checking Mode"
        If Len(Mode) <= 0 Then
            AddProbeById = "Please fill in Mode."
            Exit Function
        End If
        ' Any Mode other than ADD or REPLACE is echoed back in the reply.
        If Mode <> "ADD" And Mode <> "REPLACE" Then
            AddProbeById = "The mode '" & Mode & "' is not recognized."
            Exit Function
        End If
        sErrLocn = "Checking SSID"
        If Len(SSID) <= 0 Then
            AddProbeById = "Please fill in SS_ID."
            Exit Function
        End If
        sErrLocn = "Checking FPID"
        ' FPID is required only for REPLACE. In ADD mode the probe id used afterwards comes from
        ' the component instead.
        If Mode = "REPLACE" Then
            If Len(FPID) <= 0 Then
                AddProbeById = "Please fill in FP_ID."
                Exit Function
            End If
        End If
        sErrLocn = "Checking OID"
        If Len(OID) <= 0 Then
            AddProbeById = "Please fill in O_ID."
            Exit Function
        End If
        sErrLocn = "Checking Site"
        If Len(Site) <= 0 Then
            AddProbeById = "Please fill in Site."
            Exit Function
        End If
        sErrLocn = "Checking UserName"
        If Len(UserName) <= 0 Then
            AddProbeById = "Please fill in UserName."
            Exit Function
        End If

        '---------------------------------------------------------------
        ' create and initialize the FR DB Component
        '---------------------------------------------------------------
        sErrLocn = "Setting up FR DB Component"
        Dim objDBF As PMFRDB.clsPMFRDB
        objDBF = New PMFRDB.clsPMFRDB
        With objDBF
            .DSN = m_DSN
            .DBUserName = m_DBUsername
            .DBPassword = m_DBPassword
            .Site = Site
            .UserName = UserName
        End With

        If Mode = "ADD" Then
            sErrLocn = "Adding Probe"
            ' A BMPOID of length 2 or more selects the BMP variant, so an empty or one-character
            ' BMPOID, e.g. "" or "0", uses plain ProbeAdd. BMPOID is not validated beyond this
            ' length test.
            If Len(BMPOID) > 1 Then
                lErr = objDBF.ProbeAddBMP(SSID, OID, BMPOID, lFPID, sNewFPID)
            Else
                lErr = objDBF.ProbeAdd(SSID, OID, lFPID, sNewFPID)
            End If
        Else
            sErrLocn = "Replacing Probe"
            ' In REPLACE mode the existing FPID is the probe id, so it is copied into sNewFPID for
            ' the eye-position call below.
            sNewFPID = FPID
            If Len(BMPOID) > 1 Then
                lErr = objDBF.ProbeEditBMP(FPID, OID, BMPOID)
            Else
                lErr = objDBF.ProbeEdit(FPID, OID)
            End If
        End If
        If (lErr <> 0) Then
            AddProbeById = "ERROR: " & objDBF.LastError
            Exit Function
        End If
        ' Runs only after the add or replace has succeeded, keyed by sNewFPID, which ADD mode
        ' obtains from ProbeAdd or ProbeAddBMP. sErrLocn still names the add or replace step, so a
        ' runtime error here is reported under that label. A failure here returns an error even
        ' though the probe step already completed.
        lErr = objDBF.ProbeEyePositions(sNewFPID, LeftEyeX, LeftEyeY, RightEyeX, RightEyeY)
        If (lErr <> 0) Then
            AddProbeById = "ERROR: " & objDBF.LastError
            Exit Function
        End If

        sErrLocn = "Returning"
        AddProbeById = "OK"
        Exit Function

ReturnError:
        AddProbeById = "ERROR: " & sErrLocn & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Saves one probe/gallery comparison for session SSID. Annotation text and eye coordinates for
    ''' both images go to the chart component's InsertUpdate in a single call.
    ''' </summary>
    <WebMethod()> _
    Public Function SaveAnnotations( _
    ByVal Site As String, _
    ByVal UserName As String, _
    ByVal SSID As String, _
    ByVal GalleryOID As String, _
    ByVal ProbeOID As String, _
    ByVal GalleryAnnotations As String, _
    ByVal ProbeAnnotations As String, _
    ByVal ProbeLeftEyeX As Integer, _
    ByVal ProbeLeftEyeY As Integer, _
    ByVal ProbeRightEyeX As Integer, _
    ByVal ProbeRightEyeY As Integer, _
    ByVal GalleryRightEyeX As Integer, _
    ByVal GalleryRightEyeY As Integer, _
    ByVal GalleryLeftEyeX As Integer, _
    ByVal GalleryLeftEyeY As Integer _
        ) As String

        Dim lErr As Integer
        Dim sErrLocn As String
        Dim sFCID As String

        SaveAnnotations = "ERROR: UNKNOWN"
        On Error GoTo ReturnError

        sErrLocn = ""

        '---------------------------------------------------------------
        ' create and initialize the ObjectDB Component
        '---------------------------------------------------------------
        sErrLocn = "Reading Web.config"
        Dim sDSN As String
        sDSN = System.Configuration.ConfigurationManager.AppSettings.Item("DSN")
        If Len(sDSN) > 0 Then m_DSN = sDSN

        sErrLocn = "Checking ProbeOID"
        If Len(ProbeOID) <= 0 Then
            SaveAnnotations = "Please fill in ProbeOID."
            Exit Function
        End If
        sErrLocn = "Checking GalleryOID"
        If Len(GalleryOID) <= 0 Then
            SaveAnnotations = "Please fill in GalleryOID."
            Exit Function
        End If
        sErrLocn = "Checking Site"
        If Len(Site) <= 0 Then
            SaveAnnotations = "Please fill in Site."
            Exit Function
        End If
        sErrLocn = "Checking UserName"
        If Len(UserName) <= 0 Then
            SaveAnnotations = "Please fill in UserName."
            Exit Function
        End If
        sErrLocn = "Checking SSID"
        If Len(SSID) <= 0 Then
            SaveAnnotations = "Please fill in SS_ID."
            Exit Function
        End If

        '---------------------------------------------------------------
        ' create and initialize the Chart DB Component
        '---------------------------------------------------------------
        sErrLocn = "Setting up FR Chart DB Component"
        Dim objDBC As PMChartDB.clsPMChartDB
        objDBC = New PMChartDB.clsPMChartDB
        ' Unlike the other components in this class, the chart component receives no Site or
        ' UserName, only the connection settings.
        With objDBC
            .DSN = m_DSN
            .DBUserName = m_DBUsername
            .DBPassword = m_DBPassword
        End With

        ' Argument order differs from this method's signature. Probe annotations come before
        ' gallery annotations, and for both images the right eye is passed before the left,
        ' whereas the signature lists probe left before right and gallery right before left. sFCID
        ' goes no further than this call.
        lErr = objDBC.InsertUpdate(SSID, ProbeOID, GalleryOID, ProbeAnnotations, _
        GalleryAnnotations, ProbeRightEyeX, ProbeRightEyeY, ProbeLeftEyeX, ProbeLeftEyeY, _
        GalleryRightEyeX, GalleryRightEyeY, GalleryLeftEyeX, GalleryLeftEyeY, sFCID)
        If lErr <> 0 Then
            SaveAnnotations = "ERROR: " & objDBC.LastError
            Exit Function
        End If

        sErrLocn = "Returning"
        SaveAnnotations = "OK"
        Exit Function

ReturnError:
        SaveAnnotations = "ERROR: " & sErrLocn & " - " & Err.Description
    End Function

    '=========================================================================
    ' SessionFinished() 
    ' Remove everything from this session from the Relationship database 
    ' when the session is closed
    '=========================================================================
    <WebMethod()> _
    Public Function SessionFinished( _
    ByVal Site As String, _
    ByVal UserName As String, _
    ByVal SSID As String, _
    ByVal SessionId As String _
        ) As String

        Dim lErr As Integer
        Dim sErrLocn As String
        Dim objDBFRFlags As PMFRDB.clsPMFRDB

        SessionFinished = "ERROR: UNKNOWN"
        On Error GoTo ReturnError

        sErrLocn = ""

        '---------------------------------------------------------------
        ' create and initialize the ObjectDB Component
        '---------------------------------------------------------------
        sErrLocn = "Reading Web.config"
        Dim sDSN As String
        sDSN = System.Configuration.ConfigurationManager.AppSettings.Item("DSN")
        If Len(sDSN) > 0 Then m_DSN = sDSN

        sErrLocn = "Checking Site"
        If Len(Site) <= 0 Then
            SessionFinished = "Please fill in Site."
            Exit Function
        End If
        sErrLocn = "Checking UserName"
        If Len(UserName) <= 0 Then
            SessionFinished = "Please fill in UserName."
            Exit Function
        End If
        sErrLocn = "Checking SessionId"
        If Len(SessionId) <= 0 Then
            SessionFinished = "Please fill in SessionId."
            Exit Function
        End If

        '---------------------------------------------------------------
        ' create and initialize the FR DBFlags Component
        '---------------------------------------------------------------
        objDBFRFlags = New PMFRDB.clsPMFRDB
        With objDBFRFlags
            .DSN = m_DSN
            .DBUserName = m_DBUsername
            .DBPassword = m_DBPassword
            .Site = Site
            .UserName = UserName
        End With

        sErrLocn = "Remove Session from the Enchance Relationship database"
        ' Removal is keyed on SessionId. A non-zero result is reported with the component's
        ' LastError text after "ERROR: ".
        lErr = objDBFRFlags.EnchanceRemove(SessionId)
        If lErr <> 0 Then
            SessionFinished = "ERROR: " & objDBFRFlags.LastError
            Exit Function
        End If

        sErrLocn = "Returning"
        SessionFinished = "OK"
        Exit Function

ReturnError:
        SessionFinished = "ERROR: " & sErrLocn & " - " & Err.Description

    End Function
End Class
