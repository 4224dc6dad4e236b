' Shared definitions for an SNMP browser: access-level codes, SNMP PDU tags, ASN.1/BER type codes,
' TFTP opcodes, the MibType and TrapType records, the global MIB and trap tables, fixed BER packet
' fragments and a few Win32 imports. Several groups alias one another, so tSmiSyntax members and
' the cts constants carry the same numbers as the syn and acc constants and can be mixed freely.
' initMibData seeds entries 0 through 9 of MibData with a placeholder and MIB-II system entries,
' so MibData must already hold at least ten elements before it is called.
Option Strict Off
Option Explicit On
Module Globals

	Public Const accNone As Short = 0
	Public Const accRead As Short = 1
	Public Const accBoth As Short = 2
	Public Const accWrite As Short = 3

	''' <summary>
	''' BER context tags of SNMPv1 PDUs: &amp;HA0 GetRequest, &amp;HA1 GetNextRequest, &amp;HA2
	''' GetResponse and &amp;HA3 SetRequest.
	''' </summary>
	Public Const lrGET As Integer = 160
	Public Const lrGETNEXT As Integer = 161
	Public Const lrRESPONSE As Integer = 162
	Public Const lrSET As Integer = 163

	''' <summary>
	''' Universal ASN.1 tags and SNMP application tags, for example INTEGER 2, OCTET STRING 4,
	''' IpAddress &amp;H40 = 64, Counter &amp;H41 = 65 and TimeTicks &amp;H43 = 67.
	''' </summary>
	Public Const synOID As Short = 6
	Public Const synInt As Short = 2
	Public Const synStr As Short = 4
	Public Const synSeq As Short = 22
	Public Const synNull As Short = 5
	Public Const synEnum As Short = 16
	Public Const synIP As Short = 64
	Public Const synCtr As Short = 65
	Public Const synTime As Short = 67
	'  Note: These pseudo-syntaxes are used to encode the MIBs browsed and dumped.
	Public Const synDstr As Short = 254
	Public Const synPhys As Short = 255

	' The names the browser's code uses for the same codes.
	Public Enum tSmiSyntax As Short
		smiINT = synInt
		smiOCTETSTR = synStr
		smiNULL = synNull
		smiOID = synOID
		smiENUM = synEnum
		smiSEQ = synSeq
		smiIPADDRESS = synIP
		smiCOUNTER = synCtr
		smiTIMETICKS = synTime
		smiSTR = synDstr
		smiPHYSICAL = synPhys
	End Enum

	Public Enum tPacketEnum As Short
		''' <summary>
		''' Same value as lrSET, the SetRequest tag 163.
		''' </summary>
		ptSetDatRequest = lrSET
	End Enum

	''' <summary>
	''' Aliases of the acc constants, so either set can be compared against mtsAccess.
	''' </summary>
	Public Const ctsNoAccess As Short = accNone
	Public Const ctsReadOnly As Short = accRead
	Public Const ctsReadWrite As Short = accBoth
	Public Const ctsWriteOnly As Short = accWrite

	''' <summary>
	''' These match the MibData indexes that initMibData gives sysObjectID and sysName.
	''' </summary>
	Public Const sysObjectID As Short = 2
	Public Const sysName As Short = 5
	'---- TFTP Constants
	Public Const TftpWrq As Byte = 2
	Public Const TftpRrq As Byte = 1
	Public Const TftpData As Byte = 3
	Public Const TftpAck As Byte = 4
	Public Const TftpError As Byte = 5

	Structure ObjectType
		Public otiStart As Short
		Public otiFinish As Short
	End Structure ' * Object

	Structure MibType
		' A single MIB tree component is described with one of
		' these structures
		' ListView controls require a string key if you dont want to add
		' 25 extra bytes padding the string the key will be stored in
		' the object iod.
		<VBFixedArray(24)> Public mtiOID() As Short
		Public mtsName As String
		Public mtiSyntax As Short
		Public mtsAccess As Short
		Public mtsDescription As String
		Public mtsEnum As String

		''' <summary>
		''' The VBFixedArray attribute does not allocate the array, so mtiOID stays Nothing until
		''' this ReDim gives it 25 elements, indices 0 through 24.
		''' </summary>
		Public Sub Initialize()
			ReDim mtiOID(24)
		End Sub
	End Structure ' * MibType 

	Public iOidPos As Short
	Public iTotOidPos As Short
	Public iTrapPos As Short

	' Points to array of MIB structures.
	Public MibData() As MibType

	' Points to array of trap structures.
	Public TrapData() As TrapType

	'---- ASN1 packet encoding -BER Rules
	'   Initial bytes common to all SNMP packets
	Public budpPa() As Byte = New Byte() {&H30, &H82, 0, 0, 2, 1, 0, 4}

	'   Bytes following protected data to mark end of a get command or set command.
	Public budpPb() As Byte = New Byte() {161, &H82, 0, 25, 2, 1, 7, 2, 1, 0, 2, 1, 0, &H30, &H82, 0, 16, &H30, &H82, 0, 12, 6}

	Structure TrapType
		Public ttiEnterprise As Short
		Public ttiNumber As Short
		Public ttsName As String
		Public ttsVariables As String
		Public ttsDescription As String
	End Structure

	'---- DNS Address array
	Public initName(7) As String
	Public iMibUpdateIndex As Short
	Public sMibSlotOidIndex As String
	Public Options(25, 3) As String
	
	'---- Win API declares
	Public Const TVS_NOTOOLTIPS As Integer = &H80
	 'GetWindowLong() and SetWindowLong() constants
	Public Const GWL_STYLE As Integer = (-16)

	'---- for 32-bit Windows
	Public Declare Function LockWindowUpdate Lib "USER32" (ByVal hwndLock As Integer) As Integer
	''' <summary>
	''' GWL_STYLE (-16) makes these read and write a window's style bits, such as TVS_NOTOOLTIPS on
	''' a tree view.
	''' </summary>
	Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
	Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

	Public Sub initMibData()
		' Entry 0 is a placeholder named ? with an OID byte count of zero. Each element's OID
		' array is ReDimmed here, but the outer MibData array is never resized, so fewer than ten
		' slots would fail with an index error.
		ReDim MibData(0).mtiOID(24)
		MibData(0).mtiSyntax = synDstr
		MibData(0).mtsName = "?"
		MibData(0).mtiOID(0) = 0
		' mtiOID(0) holds the count of encoded OID bytes that follow, and 43 is the BER packing of
		' the first two arcs, 40*1+3. So 7,43,6,1,2,1,1 is the shared prefix 1.3.6.1.2.1.1.
		For i As Short = 1 To 9
			ReDim MibData(i).mtiOID(24)
			MibData(i).mtiOID(0) = 7
			MibData(i).mtiOID(1) = 43
			MibData(i).mtiOID(2) = 6
			MibData(i).mtiOID(3) = 1
			MibData(i).mtiOID(4) = 2
			MibData(i).mtiOID(5) = 1
			MibData(i).mtiOID(6) = 1
		Next
		' The last byte picks the object. For example, entry 3 becomes 43.6.1.2.1.1.3, that is
		' 1.3.6.1.2.1.1.3.
		MibData(1).mtiOID(7) = 1
		MibData(2).mtiOID(7) = 2
		MibData(3).mtiOID(7) = 3
		MibData(4).mtiOID(7) = 4
		MibData(5).mtiOID(7) = 5
		MibData(6).mtiOID(7) = 6
		MibData(7).mtiOID(7) = 7
		' ifNumber sits under the interfaces group, so the group byte changes from 1 to 2, giving
		' 1.3.6.1.2.1.2.1.
		MibData(8).mtiOID(6) = 2
		MibData(8).mtiOID(7) = 1
		' Cutting the count to 5 leaves only 43,6,1,4,1, that is 1.3.6.1.4.1. Bytes in slot 6
		' onward lie beyond the count.
		MibData(9).mtiOID(0) = 5
		MibData(9).mtiOID(4) = 4
		MibData(9).mtiOID(6) = 0
		MibData(1).mtsName = "sysDescr"
		MibData(2).mtsName = "sysObjectID"
		MibData(3).mtsName = "sysUpTime"
		MibData(4).mtsName = "sysContact"
		MibData(5).mtsName = "sysName"
		MibData(6).mtsName = "sysLocation"
		MibData(7).mtsName = "sysServices"
		MibData(8).mtsName = "ifNumber"
		MibData(9).mtsName = "enterprises"
		' Text objects use the synDstr pseudo-syntax rather than synStr, while sysObjectID and
		' enterprises carry OID syntax.
		MibData(1).mtiSyntax = synDstr
		MibData(2).mtiSyntax = synOID
		MibData(3).mtiSyntax = synTime
		MibData(4).mtiSyntax = synDstr
		MibData(5).mtiSyntax = synDstr
		MibData(6).mtiSyntax = synDstr
		MibData(7).mtiSyntax = synInt
		MibData(8).mtiSyntax = synInt
		MibData(9).mtiSyntax = synOID
		' Only sysName is writable.
		MibData(1).mtsAccess = accRead
		MibData(2).mtsAccess = accRead
		MibData(3).mtsAccess = accRead
		MibData(4).mtsAccess = accRead
		MibData(5).mtsAccess = accBoth
		MibData(6).mtsAccess = accRead
		MibData(7).mtsAccess = accRead
		MibData(8).mtsAccess = accRead
		MibData(9).mtsAccess = accRead
		' Descriptions are set for entries 1 to 8 only. enterprises keeps whatever mtsDescription
		' already held.
		MibData(1).mtsDescription = "A textual description of the entity. This value should include the full name and version identification of the system's  hardware type, software operating-system, and networking software. It is mandatory that this only contain printable ASCII characters."
		MibData(2).mtsDescription = "The vendor's authoritative identification of the network management subsystem contained in the entity. This value is allocated within the SMI enterprises subtree (1.3.6.1.4.1) and provides an easy and unambiguous means for determining `what kind of box' is being managed. For example, if vendor `Flintstones, Inc.' was assigned the subtree 1.3.6.1.4.1.4242, it could assign the identifier 1.3.6.1.4.1.4242.1.1 to its `Fred Router '."
		MibData(3).mtsDescription = "The time (in hundredths of a second) since the network management portion of the system was last re-initialized."
		MibData(4).mtsDescription = "The textual identification of the contact person for this managed node, together with information on how to contact this person."
		MibData(5).mtsDescription = "An administratively-assigned name for this managed node. By convention, this is the node's fully-qualified domain name."
		MibData(6).mtsDescription = "The physical location of this node (e.g., `telephone closet, 3rd floor')."
		MibData(7).mtsDescription = "A value which indicates the set of services that this entity primarily offers."
		MibData(8).mtsDescription = "The number of network interfaces (regardless of their current state) present on this system."
	End Sub

End Module
