' Defines the program's error numbers as public constants; nothing here runs and no state is kept.
' Each Integer value is written as an eight-digit hex literal with the top bit set, so it is a
' negative Integer. Every Integer value is vbObjectError (&H80040000, -2147221504) plus an offset,
' and the offsets fall into blocks by hundreds, one block per heading below. Where different
' sections cover the same set of items, they list those items in the same order, so an item has
' the same offset in each section. No two Integer constants share a value, and the last constant
' alone is a Decimal outside the &H8004 band.
Option Strict Off
Option Explicit On
''' <summary>
''' Because this is a Module, its Public constants can be used anywhere in the project without a
''' modErrorList prefix. A new name that another module also declares would make unqualified uses
''' ambiguous.
''' </summary>
Module modErrorList
	
	'*********************************************************************************
	'*** Class name: modErrorList ***
	'*********************************************************************************
	'
	Public Const ERR_INVALID_PASSCODE As Integer = &H80041388
	Public Const ERR_CONNECTION_TERMINATED As Integer = &H80041389
	Public Const ERR_HEARTBEAT_STUCK As Integer = &H8004138A
	''' <summary>
	''' Some names in this run lack the ERR_ prefix (this one, NOT_YET, NO_LOCAL_CONNECTION,
	''' HANGUP_CALLBACK), but they take numbers from the same sequence. A test based on the ERR_
	''' prefix would miss them.
	''' </summary>
	Public Const ABORT_CONNECTION As Integer = &H8004138B
	Public Const ERR_MODEMPREDIAL As Integer = &H8004138C
	Public Const ERR_MODEMRESET As Integer = &H8004138D
	Public Const ERR_NAK_RESPONSE As Integer = &H8004138E
	Public Const ERR_ERRORINSYNC As Integer = &H8004138F
	Public Const ERR_INVALID_RPSINDEX As Integer = &H80041390
	Public Const ERR_INVALID_EVENTLOG As Integer = &H80041391
	Public Const ERR_PORTPREP As Integer = &H80041392
	Public Const ERR_MODEM_COMMUNICATE As Integer = &H80041393
	Public Const ERR_ADDSTATUS As Integer = &H80041394
	Public Const ERR_NOCARRIER As Integer = &H80041395
	Public Const ERR_MODEM_INIT As Integer = &H80041396
	Public Const NOT_YET As Integer = &H80041397
	Public Const NO_LOCAL_CONNECTION As Integer = &H80041398
	Public Const ERR_DATALOCK_NOMATCH As Integer = &H80041399
	Public Const ERR_BADPANEL_TYPES As Integer = &H8004139A
	Public Const HANGUP_CALLBACK As Integer = &H8004139B
	Public Const ERR_CONNECTION_NOT_ESTABLISHED As Integer = &H8004139C
	Public Const ERR_NOPHONE As Integer = &H8004139D
	Public Const ERR_PANELNOTRESPONDING As Integer = &H8004139E
	Public Const ERR_EVENTHANGUP As Integer = &H8004139F
	''' <summary>
	''' This is a different constant from ERR_INVALID_CHECKSUM at the end of the module. This one is
	''' &amp;H800413A0 (offset 5024); that one is a Decimal with another value, so a comparison
	''' against one never matches the other.
	''' </summary>
	Public Const ERR_INVALIDCHECKSUM As Integer = &H800413A0
	Public Const ERR_NAKSEXCEEDED As Integer = &H800413A1
	Public Const ERR_WAITFORCHAR As Integer = &H800413A2
	Public Const ERR_BAD_TRANSACTION As Integer = &H800413A3
	Public Const ERR_WAITSYNC As Integer = &H800413A4
	Public Const ERR_BUSY_SIGNAL As Integer = &H800413A5
	Public Const ERR_SOCKCOMMUNICATION As Integer = &H800413A6
	Public Const ERR_TIMEOUT As Integer = &H800413A7
	Public Const ERR_PORTINUSE As Integer = &H800413A8
	Public Const ERR_INVALIDHOST As Integer = &H800413A9
	Public Const ERR_INCOMINGRINGINGNG As Integer = &H800413AA
	Public Const ERR_MODEM_BUSY As Integer = &H800413AB
	Public Const ERR_INACTIVITY_TIMEOUT As Integer = &H800413AC
	Public Const ERR_CHAR_TIMEOUT As Integer = &H800413AD
	Public Const ERR_NOPANELACCT As Integer = &H800413AE
	Public Const ERR_UNATTENDED As Integer = &H800413AF
	Public Const ERR_ENHANCED_TIMEOUT As Integer = &H800413B0
	Public Const ERR_INVALID_REMOTECODE As Integer = &H800413B1
	Public Const ERR_INVALID_AGENCYCODE As Integer = &H800413B2
	Public Const ERR_BUFFERSIZE_OVERFLOW As Integer = &H800413B3
	Public Const ERR_BADPANEL_TYPE_7240_SPA As Integer = &H800413B4
	''' <summary>
	''' This is the last code of the first run, at offset 5045. The next section starts at 5200, so
	''' offsets 5046 to 5199 are not assigned by any constant here.
	''' </summary>
	Public Const ERR_BADPANEL_TYPE_7240_SPA2 As Integer = &H800413B5
	'
	'*****************************************************************************
	'*** PIF error section ***
	'*****************************************************************************
	'
	Public Const ERR_PUT_PANEL_PMFU As Integer = &H800461CC
	Public Const ERR_INVALID_PMFU As Integer = &H800461CD
	Public Const ERR_INVALID_MSG_LEN As Integer = &H800461CE
	Public Const ERR_INVALID_CMD As Integer = &H800461CF
	Public Const ERR_INVALID_CMD_MOD As Integer = &H800461D0
	Public Const ERR_POINT_NOT_BYPASSABLE As Integer = &H800461D2
	Public Const ERR_INVALID_CRC16_CHK As Integer = &H800461D3
	Public Const ERR_INVALID_MSG_HEADER As Integer = &H800461D4
	Public Const ERR_INVALID_SESSION_ID As Integer = &H800461D5
	Public Const ERR_INVALID_DATA As Integer = &H800461D6
	Public Const ERR_SETTING_CHIME As Integer = &H800461D7
	Public Const ERR_POINT_UNBYPASSED As Integer = &H800461D9
	Public Const ERR_INVALID_CHALLENGE As Integer = &H800461DA
	Public Const ERR_INVALID_HVKEY As Integer = &H800461DB
	Public Const ERR_INVALID_APPLICATION_ID As Integer = &H800461DC
	Public Const ERR_ACCESS_DENIED As Integer = &H800461DD
	'
	Public Const ERR_PIFGETPARAM As Integer = &H80041450
	Public Const ERR_CUSTOMDISPLAY As Integer = &H80041451
	Public Const ERR_DATETIMEDISPLAY As Integer = &H80041452
	Public Const ERR_GETDIAGCURRENT As Integer = &H80041453
	Public Const ERR_UPDATEDIAG As Integer = &H80041454
	Public Const ERR_REFRESHDIAG As Integer = &H80041455
	Public Const ERR_DISPLAYDIAG As Integer = &H80041456
	'
	Public Const ERR_FACTDEF As Integer = &H800461B8
	Public Const ERR_FACTDEFACK As Integer = &H800461B9
	''' <summary>
	''' These names begin with ERR_SENDREQ like the Send request section further down. Their values,
	''' however, are in the 25016 band, not the 5700 block, so grouping codes by name prefix puts
	''' them in the wrong section.
	''' </summary>
	Public Const ERR_SENDREQFIREBELLSTATUS As Integer = &H800461BA
	Public Const ERR_SENDREQUNACKPOINTSSTATUS As Integer = &H800461BB
	Public Const ERR_SENDREQPOINTTROUBLESTATUS As Integer = &H800461BC
	Public Const ERR_SENDREQPOINTBYSTATUS As Integer = &H800461BD
	Public Const ERR_SENDREQPOINTTAMPSTATUS As Integer = &H800461BE
	Public Const ERR_SENDREQCHIMESTATUS As Integer = &H800461BF
	Public Const ERR_SENDREQPOINTLOWBATSTATUS As Integer = &H800461C0
	Public Const ERR_SENDREQPOINTELECSTATUS As Integer = &H800461C1
	Public Const ERR_SENDREQPOINTBATTSTATUS As Integer = &H800461C2
	Public Const ERR_SENDREQPOINTTRBLESTATUS As Integer = &H800461C3
	Public Const ERR_SENDREQPOINTEXTPOWSTATUS As Integer = &H800461C4
	Public Const ERR_SENDREQOUTPUTBATTSTATUS As Integer = &H800461C5
	Public Const ERR_SENDREQOUTPUTEXTPWRSTATUS As Integer = &H800461C6
	Public Const ERR_SENDREQOUTPUTSTATE As Integer = &H800461C7
	Public Const ERR_SENDREQCONCENSTATUS As Integer = &H800461C8
	Public Const ERR_SENDREQWIREDPOINTEXPSTATUS As Integer = &H800461C9
	Public Const ERR_SENDREQWSNHUBSTATUS As Integer = &H800461CA
	''' <summary>
	''' This run ends at &amp;H800461CB, and ERR_PUT_PANEL_PMFU above holds &amp;H800461CC.
	''' &amp;H800461B8 through &amp;H800461DD are one range split across two places; only
	''' &amp;H800461D1 and &amp;H800461D8 in it are unassigned.
	''' </summary>
	Public Const ERR_SENDREQCONSTATUS As Integer = &H800461CB
	'
	'*****************************************************************************
	'*** Define panel layout section ***
	'*****************************************************************************
	'
	Public Const ERR_DEFINEPANELPNL As Integer = &H800414B4
	Public Const ERR_DEFINEPOINTPNL As Integer = &H800414B5
	Public Const ERR_DEFINEAREAPNL As Integer = &H800414B6
	Public Const ERR_DEFINEOUTPUTPNL As Integer = &H800414B7
	Public Const ERR_DEFINESDIPNL As Integer = &H800414B8
	Public Const ERR_DEFINENACRNACPNL As Integer = &H800414B9
	Public Const ERR_DEFINEBUSPNL As Integer = &H800414BA
	Public Const ERR_DEFINERELAYPNL As Integer = &H800414BB
	Public Const ERR_DEFINEMUXPNL As Integer = &H800414BC
	Public Const ERR_DEFINEPARTITIONPNL As Integer = &H800414BD
	Public Const ERR_DEFINEZONEPNL As Integer = &H800414BE
	Public Const ERR_DEFINEDOORSPNL As Integer = &H800414BF
	Public Const ERR_DEFINEOPTIONSPNL As Integer = &H800414C0
	Public Const ERR_DEFINESYSTEMCONTROLPNL As Integer = &H800414C1
	Public Const ERR_DEFINEMASTERZONEPNL As Integer = &H800414C2
	Public Const ERR_DEFINEEXPANDEDPOINTSPNL As Integer = &H800414C3
	Public Const ERR_DEFINEAREAOPTIONSPNL As Integer = &H800414C4
	Public Const ERR_DEFINEKEYPADOPTIONSPNL As Integer = &H800414C5
	''' <summary>
	''' This is the flags slot at offset +18 (5318). The display, read, send request and status send
	''' sections use +18 for flags as well.
	''' </summary>
	Public Const ERR_DEFINEFLAGSPNL As Integer = &H800414C6
	'
	'*****************************************************************************
	'*** Display status section ***
	'*****************************************************************************
	'
	Public Const ERR_DISPLAYPANELSTATUS As Integer = &H80041518
	Public Const ERR_DISPLAYPOINTSTATUS As Integer = &H80041519
	Public Const ERR_DISPLAYAREASTATUS As Integer = &H8004151A
	Public Const ERR_DISPLAYOUTPUTSTATUS As Integer = &H8004151B
	Public Const ERR_DISPLAYSDISTATUS As Integer = &H8004151C
	Public Const ERR_DISPLAYNACRNACSTATUS As Integer = &H8004151D
	Public Const ERR_DISPLAYBUSSTATUS As Integer = &H8004151E
	Public Const ERR_DISPLAYRELAYSTATUS As Integer = &H8004151F
	Public Const ERR_DISPLAYMUXSTATUS As Integer = &H80041520
	Public Const ERR_DISPLAYPARTITIONSTATUS As Integer = &H80041521
	Public Const ERR_DISPLAYZONESTATUS As Integer = &H80041522
	Public Const ERR_DISPLAYDOORSSTATUS As Integer = &H80041523
	Public Const ERR_DISPLAYOPTIONSSTATUS As Integer = &H80041524
	Public Const ERR_DISPLAYSYSTEMCONTROLSTATUS As Integer = &H80041525
	Public Const ERR_DISPLAYMASTERZONESTATUS As Integer = &H80041526
	Public Const ERR_DISPLAYEXPANDEDPOINTSSTATUS As Integer = &H80041527
	Public Const ERR_DISPLAYAREAOPTIONSSTATUS As Integer = &H80041528
	Public Const ERR_DISPLAYKEYPADOPTIONSSTATUS As Integer = &H80041529
	Public Const ERR_DISPLAYFLAGSTATUS As Integer = &H8004152A
	'
	'*****************************************************************************
	'*** Update diagnostic display section ***
	'*****************************************************************************
	'
	Public Const ERR_UPDATEDIAGPANEL As Integer = &H8004157C
	Public Const ERR_UPDATEDIAGPOINT As Integer = &H8004157D
	Public Const ERR_UPDATEDIAGAREA As Integer = &H8004157E
	Public Const ERR_UPDATEDIAGOUTPUT As Integer = &H8004157F
	Public Const ERR_UPDATEDIAGSDI As Integer = &H80041580
	Public Const ERR_UPDATEDIAGNACRNAC As Integer = &H80041581
	Public Const ERR_UPDATEDIAGBUS As Integer = &H80041582
	Public Const ERR_UPDATEDIAGRELAY As Integer = &H80041583
	Public Const ERR_UPDATEDIAGMUX As Integer = &H80041584
	Public Const ERR_UPDATEDIAGPARTITION As Integer = &H80041585
	Public Const ERR_UPDATEDIAGZONE As Integer = &H80041586
	Public Const ERR_UPDATEDIAGDOORS As Integer = &H80041587
	Public Const ERR_UPDATEDIAGOPTIONS As Integer = &H80041588
	Public Const ERR_UPDATEDIAGSYSTEMCONTROL As Integer = &H80041589
	Public Const ERR_UPDATEDIAGMASTERZONE As Integer = &H8004158A
	Public Const ERR_UPDATEDIAGEXPANDEDPOINTS As Integer = &H8004158B
	Public Const ERR_UPDATEDIAGAREAOPTIONS As Integer = &H8004158C
	Public Const ERR_UPDATEDIAGKEYPADOPTIONS As Integer = &H8004158D
	'
	'*****************************************************************************
	'*** Read status section ***
	'*****************************************************************************
	'
	Public Const ERR_READPANELSTATUS As Integer = &H800415E0
	Public Const ERR_READPOINTSTATUS As Integer = &H800415E1
	Public Const ERR_READAREASTATUS As Integer = &H800415E2
	Public Const ERR_READOUTPUTSTATUS As Integer = &H800415E3
	Public Const ERR_READSDISTATUS As Integer = &H800415E4
	Public Const ERR_READNACRNACSTATUS As Integer = &H800415E5
	Public Const ERR_READBUSSTATUS As Integer = &H800415E6
	Public Const ERR_READRELAYSTATUS As Integer = &H800415E7
	Public Const ERR_READMUXSTATUS As Integer = &H800415E8
	Public Const ERR_READPARTITIONSTATUS As Integer = &H800415E9
	Public Const ERR_READZONESTATUS As Integer = &H800415EA
	Public Const ERR_READDOORSSTATUS As Integer = &H800415EB
	Public Const ERR_READOPTIONSSTATUS As Integer = &H800415EC
	Public Const ERR_READSYSTEMCONTROLSTATUS As Integer = &H800415ED
	Public Const ERR_READMASTERZONESTATUS As Integer = &H800415EE
	Public Const ERR_READEXPANDEDPOINTSSTATUS As Integer = &H800415EF
	Public Const ERR_READAREAOPTIONSSTATUS As Integer = &H800415F0
	Public Const ERR_READKEYPADOPTIONSSTATUS As Integer = &H800415F1
	Public Const ERR_READFLAGSTATUS As Integer = &H800415F2
	'
	'*****************************************************************************
	'*** Send request section ***
	'*****************************************************************************
	'
	Public Const ERR_SENDREQPANELSTATUS As Integer = &H80041644
	Public Const ERR_SENDREQPOINTSTATUS As Integer = &H80041645
	Public Const ERR_SENDREQAREASTATUS As Integer = &H80041646
	Public Const ERR_SENDREQOUTPUTSTATUS As Integer = &H80041647
	Public Const ERR_SENDREQSDISTATUS As Integer = &H80041648
	Public Const ERR_SENDREQNACRNACSTATUS As Integer = &H80041649
	Public Const ERR_SENDREQBUSSTATUS As Integer = &H8004164A
	Public Const ERR_SENDREQRELAYSTATUS As Integer = &H8004164B
	Public Const ERR_SENDREQMUXSTATUS As Integer = &H8004164C
	Public Const ERR_SENDREQPARTITIONSTATUS As Integer = &H8004164D
	Public Const ERR_SENDREQZONESTATUS As Integer = &H8004164E
	Public Const ERR_SENDREQDOORSSTATUS As Integer = &H8004164F
	Public Const ERR_SENDREQOPTIONSSTATUS As Integer = &H80041650
	Public Const ERR_SENDREQSYSTEMCONTROLSTATUS As Integer = &H80041651
	Public Const ERR_SENDREQMASTERZONESTATUS As Integer = &H80041652
	Public Const ERR_SENDREQEXPANDEDPOINTSSTATUS As Integer = &H80041653
	Public Const ERR_SENDREQAREAOPTIONSSTATUS As Integer = &H80041654
	Public Const ERR_SENDREQKEYPADOPTIONSSTATUS As Integer = &H80041655
	''' <summary>
	''' This is offset 5718, the +18 flags slot of this section. Code that compares against it must
	''' use the name exactly as declared here.
	''' </summary>
	Public Const ERR_SENDREQFLAGTATUS As Integer = &H80041656
	''' <summary>
	''' This is one of the two extra slots past flags. ERR_SENDREQINTDIAGSTATUS at 5720 is the
	''' highest offset in the 5700 block.
	''' </summary>
	Public Const ERR_SENDREQMICPSTATUS As Integer = &H80041657
	Public Const ERR_SENDREQINTDIAGSTATUS As Integer = &H80041658
	'
	'*****************************************************************************
	'*** Panel status send section ***
	'*****************************************************************************
	'
	Public Const ERR_PANELSTATUSSEND As Integer = &H800416A8
	Public Const ERR_POINTSTATUSSEND As Integer = &H800416A9
	Public Const ERR_AREASTATUSSEND As Integer = &H800416AA
	Public Const ERR_OUTPUTSTATUSSEND As Integer = &H800416AB
	Public Const ERR_SDISTATUSSEND As Integer = &H800416AC
	Public Const ERR_NACRNACSTATUSSEND As Integer = &H800416AD
	Public Const ERR_BUSSTATUSSEND As Integer = &H800416AE
	Public Const ERR_RELAYSTATUSSEND As Integer = &H800416AF
	Public Const ERR_MUXSTATUSSEND As Integer = &H800416B0
	Public Const ERR_PARTITIONSTATUSSEND As Integer = &H800416B1
	Public Const ERR_ZONESTATUSSEND As Integer = &H800416B2
	Public Const ERR_DOORSSTATUSSEND As Integer = &H800416B3
	Public Const ERR_OPTIONSSTATUSSEND As Integer = &H800416B4
	Public Const ERR_SYSTEMCONTROLSTATUSSEND As Integer = &H800416B5
	Public Const ERR_MASTERZONESTATUSSEND As Integer = &H800416B6
	Public Const ERR_EXPANDEDPOINTSSTATUSSEND As Integer = &H800416B7
	Public Const ERR_AREAOPTIONSSTATUSSEND As Integer = &H800416B8
	Public Const ERR_KEYPADOPTIONSSTATUSSEND As Integer = &H800416B9
	Public Const ERR_FLAGSTATUSSEND As Integer = &H800416BA
	'
	'*****************************************************************************
	'*** Send address field section ***
	'*****************************************************************************
	'
	Public Const ERR_SENDUNBYPASSPTS As Integer = &H8004170C
	Public Const ERR_SENDBYPASSPTS As Integer = &H8004170D
	Public Const ERR_SENDENABLEPTS As Integer = &H8004170E
	Public Const ERR_SENDDISABLEPTS As Integer = &H8004170F
	Public Const ERR_SENDRESETSENSOR As Integer = &H80041710
	Public Const ERR_SENDSILENCEBELL As Integer = &H80041711
	Public Const ERR_SENDWATCHMODEON As Integer = &H80041712
	Public Const ERR_SENDARMSTATE As Integer = &H80041713
	Public Const ERR_SENDCHANGEPARTITIONS As Integer = &H80041714
	Public Const ERR_SENDCHANGEOUTPUT As Integer = &H80041715
	Public Const ERR_SENDCHANGEPOINTS As Integer = &H80041716
	Public Const ERR_SENDRESETRELAY As Integer = &H80041717
	Public Const ERR_SENDSETRELAY As Integer = &H80041718
	Public Const ERR_SENDUNLOCKDOOR As Integer = &H80041719
	Public Const ERR_SENDLOCKDOOR As Integer = &H8004171A
	Public Const ERR_SENDSECUREDOOR As Integer = &H8004171B
	Public Const ERR_SENDUNSECUREDOOR As Integer = &H8004171C
	Public Const ERR_SENDEXITAREA As Integer = &H8004171D
	Public Const ERR_SENDPERMINSTANTARM As Integer = &H8004171E
	Public Const ERR_SENDPERMDELAYEXIT As Integer = &H8004171F
	Public Const ERR_SENDDISARMAREAS As Integer = &H80041720
	Public Const ERR_SENDBELLTEST As Integer = &H80041721
	'
	'*****************************************************************************
	'*** Send display section ***
	'*****************************************************************************
	'
	Public Const ERR_SENDDISPLAY As Integer = &H80041722
	Public Const ERR_SDIDISPLAYTEXT As Integer = &H80041723
	'
	Public Const ERR_SENDLATETOCLOSE As Integer = &H80041724
	Public Const ERR_SENDREQPOINTTEXT As Integer = &H80041725
	Public Const ERR_SENDREQPOINTLOCATION As Integer = &H80041726
	Public Const ERR_SENDREQDETAILEDSDISTATUS As Integer = &H80041727
	Public Const ERR_SENDREQDOORTEXT As Integer = &H80041728
	Public Const ERR_SENDINTERNALFLAGS As Integer = &H80041729
	'
	Public Const ERR_INVALID_CHECKSUM As Decimal = -2146971163D
	
End Module
