Imports Microsoft.Win32

''' <summary>
''' 系统的Class ID
''' </summary>
''' <remarks></remarks>
Public Class SystemClassID
    '/// <summary>
    '/// Specifies the settings that determine what notifications the user will receive.
    '/// </summary>
    '/// <remarks>
    '/// This ControlPanel item is available if the OS CLSID property includes the High, Specialized, Professional or ServerCore flag.
    '/// </remarks>
    ' s {BB64F8A7-BEE7-4E1A-AB8D-7D8273F7FDB6}
    ' p ms-settings:actioncenter
    Public Const ActionCenter = "{BB64F8A7-BEE7-4E1A-AB8D-7D8273F7FDB6}"
    ''' <summary>
    ''' Constants with no comment above them hold only the braced CLSID text. Like the rest, each is
    ''' passed as the ClassID argument of the GetClassInfoFromClassID methods, which append it to
    ''' HKEY to form a key path under HKEY_CLASSES_ROOT. Registry key names are matched without
    ''' regard to case, so the mixed letter case across these values does not affect those lookups.
    ''' </summary>
    Public Const AddNetworkLocation = "{D4480A50-BA28-11d1-8E75-00C04FA31A86}"
    Public Const AdministrativeTools = "{D20EA4E1-3957-11d2-A40B-0C5020524153}"
    Public Const AdvancedUserAccounts = "{7A9D77BD-5403-11d2-8785-2E0420524153}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={4234d49b-0245-4df3-b780-3893943456e1} LocalizedString =@%windir%\System32\AppXDeploymentClient.dll,-2
    Public Const Applications = "{4234d49b-0245-4df3-b780-3893943456e1}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={9C60DE1E-E5FC-40f4-A487-460851A8D915} LocalizedString =@shell32.dll,-4156
    Public Const AutoPlay = "{9C60DE1E-E5FC-40f4-A487-460851A8D915}"
    Public Const BackupandRestore = "{B98A2BEA-7D42-4558-8BD1-832F41BAC6FD}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={0142e4d0-fb7a-11dc-ba4a-000ffe7ab428} LocalizedString =@%ProgramFiles%\Windows Biometric Framework\bwrshell.dll,-101
    Public Const BiometricDevices = "{0142e4d0-fb7a-11dc-ba4a-000ffe7ab428}"
    Public Const BitLockerDriveEncryption = "{D9EF8727-CAC2-4e60-809E-86F80A666C91}"
    Public Const BluetoothDevices = "{28803F59-3A75-4058-995F-4EE5503B023C}"

    Public Const Briefcase = "{85BBD920-42A0-1069-A2E4-08002B30309D}"
    Public Const ColorManagement = "{B2C761C6-29BC-4f19-9251-E6195265BAF1}"
    ''' <summary>
    ''' This value is the key used in the registry sample placed above GetClassInfoTip, whose
    ''' DefaultIcon and InfoTip entries show the kind of data the icon and tooltip lookups read.
    ''' </summary>
    Public Const Computer = "{20d04fe0-3aea-1069-a2d8-08002b30309d}"

    ' p control
    Public Const ControlPanel_Iconsview = "{21EC2020-3AEA-1069-A2DD-08002B30309D}" '控制面板(图标视图)
    ' p shell:::{ED7BA470-8E54-465E-825C-99712043E01C}
    Public Const ControlPanel_AllTasks = "{ED7BA470-8E54-465E-825C-99712043E01C}"
    Public Const ControlPanel_Categoryview = "{26EE0668-A00A-44D7-9371-BEB064C98683}" '控制面板(分类视图)

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={1206F5F1-0569-412C-8FEC-3204630DFB70} LocalizedString =@keymgr.dll,-103
    Public Const CredentialManager = "{1206F5F1-0569-412C-8FEC-3204630DFB70}"

    ''' <summary>
    ''' DateandTime and TimeandDate hold the same value, so GetConstantName can return either name
    ''' for it. Which one depends on the order GetFields reports them, and reflection does not
    ''' promise declaration order.
    ''' </summary>
    Public Const DateandTime = "{E2E7934B-DCE5-43C4-9576-7FE4F75E7480}"


    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={00C6D95F-329C-409a-81D7-C46C66EA7F33} LocalizedString =@%SystemRoot%\system32\Location.dll,-100
    Public Const DefaultLocation = "{00C6D95F-329C-409a-81D7-C46C66EA7F33}"

    ' Save this CLSID path as follow, to prevent it be cleaned up in case you sweep the regisitry.Add this DWORD named "System.ApplicationName" and its value must be "Microsoft.DefaultPrograms"
    ' HKEY_CLASSES_ROOT\mssettingsDefaultPrograms\shell\open\command   Vala Unknown
    Public Const DefaultPrograms1 = "{17cd9488-1228-4b2f-88ce-4298e93e0966}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={E44E5D18-0652-4508-A4E2-8A090067BCB0} LocalizedString =@%WinDir%\System32\shell32.dll,-51383
    Public Const DefaultPrograms2 = "{E44E5D18-0652-4508-A4E2-8A090067BCB0}"
    Public Const DesktopGadgets = "{37efd44d-ef8d-41b1-940d-96973a50e9e0}"
    Public Const DesktopinFavorites = "{04731B67-D933-450a-90E6-4ACD2E9408FE}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={74246bfc-4c96-11d0-abef-0020af6b0b7a} LocalizedString =@%windir%\system32\devmgr.dll,-70
    Public Const DeviceManager = "{74246bfc-4c96-11d0-abef-0020af6b0b7a}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={A8A91A66-3A7D-4424-8D24-04E180695C7A} LocalizedString =@%SystemRoot%\System32\DevicesFlowControl.dll,-1000
    Public Const DevicesandPrinters = "{A8A91A66-3A7D-4424-8D24-04E180695C7A}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={C555438B-3C23-4769-A71F-B6D3D9B6053A} LocalizedString =@%SystemRoot%\system32\dpiScaling.exe,-2
    Public Const Display_DPI = "{C555438B-3C23-4769-A71F-B6D3D9B6053A}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={D555645E-D4F8-4c29-A827-D93C859C4F2A} LocalizedString =@shell32.dll,-25450
    Public Const EaseofAccessCenter = "{D555645E-D4F8-4c29-A827-D93C859C4F2A}"
    ''' <summary>
    ''' Email_defaultprogram, HelpandSupport, Run, Search, Search1 and SetProgramAccessandDefaults
    ''' share every group but the first, so each value must be kept exact. One changed digit still
    ''' gives a well-formed CLSID that opens another key or none.
    ''' </summary>
    Public Const Email_defaultprogram = "{2559a1f5-21d7-11d4-bdaf-00c04f60b9f0}"
    Public Const Favorites = "{323CA680-C24D-4099-B94D-446DD2D7249E}"
    Public Const FileExplorer = "{52205fd8-5dfb-447d-801a-d0b52f2e83e1}"
    Public Const FileHistory = "{F6B6E965-E9B2-444B-9286-10C9152EDBC5}"
    Public Const Flip3D = "{3080F90E-D7AD-11D9-BD98-0000947B0257}"
    Public Const FolderOptions = "{6DFD7C5C-2451-11d3-A299-00C04F8EF6AF}"
    Public Const FontSettings = "{93412589-74D4-4E4E-AD0E-E0CB621440FD}"
    Public Const Fonts = "{BD84B380-8CA2-1069-AB1D-08000948F534}"
    Public Const GameControllers = "{259EF4B1-E6C9-4176-B574-481532C9BCE8}"
    Public Const GamesExplorer = "{ED228FDF-9EA8-4870-83b1-96b02CFE0D52}"
    Public Const GetPrograms = "{15eae92e-f17a-4431-9f28-805e482dafd4}"
    Public Const GettingStarted = "{CB1B7F8C-C50A-4176-B604-9E24DEE8D4D1}"


    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={2559a1f1-21d7-11d4-bdaf-00c04f60b9f0} LocalizedString =@%ProgramFiles%\Windows NT\Accessories\wordpad.exe,-5360
    Public Const HelpandSupport = "{2559a1f1-21d7-11d4-bdaf-00c04f60b9f0}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={67CA7650-96E6-4FDD-BB43-A8E774F73A57} LocalizedString =@%SystemRoot%\System32\Windows.HomeGroup.dll,-12138
    Public Const HomeGroup = "{67CA7650-96E6-4FDD-BB43-A8E774F73A57}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={87D66A43-7B11-4A28-9811-C86EE395ACF7} LocalizedString =@shell32.dll,-50830
    Public Const IndexingOptions = "{87D66A43-7B11-4A28-9811-C86EE395ACF7}"
    Public Const Infared = "{A0275511-0E86-4ECA-97C2-ECD8F1221D08}"

    ' mw.NamespaceName Current Update 
    ' p shell:::{d450a8a1-9568-45c7-9c0e-b4f9fb4537bd}
    Public Const InstalledUpdates = "{d450a8a1-9568-45c7-9c0e-b4f9fb4537bd}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={A3DD4F92-658A-410F-84FD-6FBBBEF2FFFE} LocalizedString =@shell32.dll,-50827
    Public Const InternetOptions = "{A3DD4F92-658A-410F-84FD-6FBBBEF2FFFE}"
    Public Const iSCCIInitiator = "{A304259D-52B8-4526-8B1A-A1D6CECC8243}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={725BE8F7-668E-4C7B-8F90-46BDB0936430} LocalizedString =@main.cpl,-102
    Public Const KeyboardProperties = "{725BE8F7-668E-4C7B-8F90-46BDB0936430}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={031E4825-7B94-4dc3-B131-E946B44C8DD5} LocalizedString =@%APPDATA%\Microsoft\Windows\Libraries\Home.library-ms,-2
    Public Const Libraries = "{031E4825-7B94-4dc3-B131-E946B44C8DD5}"
    ''' <summary>
    ''' Location repeats the value of DefaultLocation. Likewise MobilityCenter and
    ''' WindowsMobilityCenter share a value, as do PerformanceInformationandTools and WEI. This
    ''' matters only for GetConstantName, which can report just one name per value.
    ''' </summary>
    Public Const Location = "{00C6D95F-329C-409a-81D7-C46C66EA7F33}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={E9950154-C418-419e-A90A-20C5287AE24B} LocalizedString =@%SystemRoot%\System32\Location.dll,-100
    Public Const LocationandOtherSensors = "{E9950154-C418-419e-A90A-20C5287AE24B}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={1fa9085f-25a2-489b-85d4-86326eedcd87} LocalizedString =@netshell.dll,-34099
    Public Const ManageWirelessNetworks = "{1fa9085f-25a2-489b-85d4-86326eedcd87}"

    ' p shell:::{5ea4f148-308c-46d7-98a9-49041b1dd468}
    Public Const MobilityCenter = "{5ea4f148-308c-46d7-98a9-49041b1dd468}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={6C8EEC18-8D75-41B2-A177-8831D59D2D50} LocalizedString =@main.cpl,-104
    Public Const MouseProperties = "{6C8EEC18-8D75-41B2-A177-8831D59D2D50}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={450d8fba-ad25-11d0-98a8-0800361b1103} LocalizedString =@shell32.dll,-8964
    Public Const MyDocuments = "{450d8fba-ad25-11d0-98a8-0800361b1103}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={F02C1A0D-BE21-4350-88B0-7367FC96EF3C} LocalizedString =@%systemroot%\system32\shell32.dll,-25457
    Public Const Network = "{F02C1A0D-BE21-4350-88B0-7367FC96EF3C}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={8E908FC9-BECC-40f6-915B-F4CA0E70D03D} LocalizedString =@%SystemRoot%\system32\NetworkAndSharingCenter.dll,-1
    Public Const NetworkandSharingCenter = "{8E908FC9-BECC-40f6-915B-F4CA0E70D03D}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={38A98528-6CBF-4CA9-8DC0-B1E1D10F7B1B} LocalizedString =@lang.dll,-12263
    Public Const NetworkCenterNotification = "{38A98528-6CBF-4CA9-8DC0-B1E1D10F7B1B}"
    ' 缺少NetworkConnections.dll
    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={7007ACC7-3202-11D1-AAD2-00805FC1270E} LocalizedString =@netshell.dll,-2
    Public Const NetworkConnections1 = "{7007ACC7-3202-11D1-AAD2-00805FC1270E}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={992CFFA0-F557-101A-88EC-00DD010CCC48} LocalizedString =@netshell.dll,-8453
    Public Const NetworkConnections2 = "{992CFFA0-F557-101A-88EC-00DD010CCC48}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={E7DE9B1A-7533-4556-9484-B26FB486475E} LocalizedString =@netshell.dll,-1000
    Public Const NetworkMap = "{E7DE9B1A-7533-4556-9484-B26FB486475E}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={208D2C60-3AEA-1069-A2D7-08002B30309D} =My Network Places
    Public Const NetworkNeighborhood = "{208D2C60-3AEA-1069-A2D7-08002B30309D}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={208D2C60-3AEA-1069-A2D7-08002B30309D} =Network /
    Public Const Network_WorkGroup_Places = "{208D2C60-3AEA-1069-A2D7-08002B30309D}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={05d7b0f4-2121-4eff-bf6b-ed3f69b894d9} LocalizedString =@%SystemRoot%\System32\mpr.dll,-1926
    Public Const NotificationAreaIcons = "{05d7b0f4-2121-4eff-bf6b-ed3f69b894d9}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={AFDB1F70-2A4C-11d2-9039-00C04F8EEB3E} LocalizedString =@%SystemRoot%\system32\shell32.dll,-30574
    Public Const OfflineFilesFolder = "{AFDB1F70-2A4C-11d2-9039-00C04F8EEB3E}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={96AE8D84-A250-4520-95A5-A47A7E3C548B} LocalizedString =@%SystemRoot%\System32\WpcCpl.dll,-1000
    Public Const ParenatalControls = "{96AE8D84-A250-4520-95A5-A47A7E3C548B}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={F82DF8F7-8B9F-442E-A48C-818EA735FF9B} LocalizedString =@tabletpc.cpl,-11
    Public Const PenandTouch = "{F82DF8F7-8B9F-442E-A48C-818EA735FF9B}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={5224F545-A443-4859-BA23-7B5A95BDC8EF} LocalizedString =@%SystemRoot%\system32\shell32.dll,-1502
    Public Const PeopleNearMe = "{5224F545-A443-4859-BA23-7B5A95BDC8EF}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={78F3955E-3B90-4184-BD14-5397C15F1EFC} LocalizedString =@shell32.dll,-30565
    Public Const PerformanceInformationandTools = "{78F3955E-3B90-4184-BD14-5397C15F1EFC}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={ED834ED6-4B5A-4bfe-8F11-A626DCB6A921} LocalizedString =@themecpl.dll,-1
    Public Const Personalization = "{ED834ED6-4B5A-4bfe-8F11-A626DCB6A921}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={40419485-C444-4567-851A-2DD7BFA1684D} LocalizedString =@%systemroot%\system32\telephon.cpl,-4014
    Public Const PhoneModemLocationInformation = "{40419485-C444-4567-851A-2DD7BFA1684D}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={025A5937-A6BE-4686-A844-36FE4BEC8B6D} LocalizedString =@powercfg.cpl,-1
    Public Const PowerOptions = "{025A5937-A6BE-4686-A844-36FE4BEC8B6D}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={2227A280-3AEA-1069-A2DE-08002B30309D} LocalizedString =@%SystemRoot%\System32\FXSRESM.dll,-85
    Public Const Printers1 = "{2227A280-3AEA-1069-A2DE-08002B30309D}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={863aa9fd-42df-457b-8e4d-0de1b8015c60} LocalizedString =@netshell.dll,-38014
    Public Const Printers2 = "{863aa9fd-42df-457b-8e4d-0de1b8015c60}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={7b81be6a-ce2b-4676-a29e-eb907a5126c5} LocalizedString =@shell32.dll,-22001
    Public Const ProgramsandFeatures = "{7b81be6a-ce2b-4676-a29e-eb907a5126c5}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={4336a54d-038b-4685-ab02-99bb52d3fb8b} LocalizedString =@netshell.dll,-34591
    Public Const Publicfolder = "{4336a54d-038b-4685-ab02-99bb52d3fb8b}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={22877a6d-37a1-461a-91b0-dbda5aaebc99} LocalizedString =@shell32.dll,-37890
    Public Const RecentPlaces = "{22877a6d-37a1-461a-91b0-dbda5aaebc99}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={9FE63AFD-59CF-4419-9775-ABCC3849F861} LocalizedString =@%SystemRoot%\System32\rstrtmgr.dll,-1005
    Public Const Recovery_SystemRestore = "{9FE63AFD-59CF-4419-9775-ABCC3849F861}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={645FF040-5081-101B-9F08-00AA002F954E} LocalizedString =@%SystemRoot%\system32\shell32.dll,-8964
    Public Const RecycleBin = "{645FF040-5081-101B-9F08-00AA002F954E}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={62d8ed13-c9d0-4ce8-a914-47dd628fb1b0} LocalizedString =@%systemroot%\system32\shell32.dll,-28584
    Public Const RegionandLanguage = "{62d8ed13-c9d0-4ce8-a914-47dd628fb1b0}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={241D7C96-F8BF-4F85-B01F-E2B043341A4B} LocalizedString =@%SystemRoot%\System32\tsworkspace.dll,-1
    Public Const RemoteAppandDesktopConnections = "{241D7C96-F8BF-4F85-B01F-E2B043341A4B}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={2559a1f3-21d7-11d4-bdaf-00c04f60b9f0} LocalizedString =@shell32.dll,-12710
    Public Const Run = "{2559a1f3-21d7-11d4-bdaf-00c04f60b9f0}"
    ''' <summary>
    ''' Search and Search1 hold distinct values, so IsConstantValue and GetConstantName treat them
    ''' as separate constants.
    ''' </summary>
    Public Const Search = "{2559a1f0-21d7-11d4-bdaf-00c04f60b9f0}"
    Public Const Search1 = "{2559a1f8-21d7-11d4-bdaf-00c04f60b9f0}"
    Public Const SetProgramAccessandDefaults = "{2559a1f7-21d7-11d4-bdaf-00c04f60b9f0}"
    Public Const ShowDesktop = "{3080F90D-D7AD-11D9-BD98-0000947B0257}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={F2DDFC82-8F12-4CDD-B7DC-D4FE1425AA4D} LocalizedString =@mmsys.cpl,-1
    Public Const Sound = "{F2DDFC82-8F12-4CDD-B7DC-D4FE1425AA4D}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={58E3C745-D971-4081-9034-86E34B30836A} LocalizedString =@shell32.dll,-36640
    Public Const SpeechRecognition = "{58E3C745-D971-4081-9034-86E34B30836A}"

    ' p shell:::{F942C606-0914-47AB-BE56-1321B8035096}
    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={F942C606-0914-47AB-BE56-1321B8035096} LocalizedString =@%SystemRoot%\System32\stobject.dll,-101
    Public Const StorageSpaces = "{F942C606-0914-47AB-BE56-1321B8035096}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={9C73F5E5-7AE7-4E32-A8E8-8D23B85255BF} LocalizedString =@shell32.dll,-33851
    Public Const SyncCenter = "{9C73F5E5-7AE7-4E32-A8E8-8D23B85255BF}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={BB06C0E4-D293-4f75-8A90-CB05B6477EEE} LocalizedString =@sysdm.cpl,-1
    Public Const System = "{BB06C0E4-D293-4f75-8A90-CB05B6477EEE}"

    ' VerticalResolution =900 HorizontalResolution =1600 
    Public Const OneDrive = "{8E74D236-7F35-4720-B138-1FED0B85EA75}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={80F3F1D5-FECA-45F3-BC32-752C152E456E} LocalizedString =@dtl.dll,-4209
    Public Const TabletPCSettings = "{80F3F1D5-FECA-45F3-BC32-752C152E456E}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={0DF44EAA-FF21-4412-828E-260A8728E7F1} LocalizedString =@shell32.dll,-50295
    Public Const TaskbarandStartMenu = "{0DF44EAA-FF21-4412-828E-260A8728E7F1}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={D17D1D6D-CC3F-4815-8FE3-607E7D5D10B3} LocalizedString =@speech.dll,-12288
    Public Const TexttoSpeech = "{D17D1D6D-CC3F-4815-8FE3-607E7D5D10B3}"
    ''' <summary>
    ''' IsConstantValue is unaffected by this duplicate of DateandTime's value, because it only asks
    ''' whether any constant matches.
    ''' </summary>
    Public Const TimeandDate = "{E2E7934B-DCE5-43C4-9576-7FE4F75E7480}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={C58C4893-3BE0-4B45-ABB5-A63E4B8C8651} LocalizedString =@shell32.dll,-36974
    Public Const Troubleshooting = "{C58C4893-3BE0-4B45-ABB5-A63E4B8C8651}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={60632754-c523-4b62-b45c-4172da012619} LocalizedString =@%SystemRoot%\system32\shell32.dll,-50704
    Public Const UserAccounts = "{60632754-c523-4b62-b45c-4172da012619}"
    Public Const UserFolder = "{59031a47-3f72-44a7-89c5-5595fe6b30ee}"
    Public Const WebBrowser_default = "{871C5380-42A0-1069-A2EA-08002B30309D}"
    Public Const WindowsAnytimeUpgrade = "{BE122A0E-4503-11DA-8BDE-F66BAD1E3F3A}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={78CB147A-98EA-4AA6-B0DF-C8681F69341C} LocalizedString =@shell32.dll,-50687
    Public Const WindowsCardspace = "{78CB147A-98EA-4AA6-B0DF-C8681F69341C}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={D8559EB9-20C0-410E-BEDA-7ED416AECC2A} LocalizedString =@%SystemRoot%\system32\wscui.cpl,-1
    Public Const WindowsDefender = "{D8559EB9-20C0-410E-BEDA-7ED416AECC2A}"
    Public Const WindowsFeatures = "{67718415-c450-4f3c-bf8a-b487642dc39b}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={78F3955E-3B90-4184-BD14-5397C15F1EFC} LocalizedString =@shell32.dll,-30565
    Public Const WEI = "{78F3955E-3B90-4184-BD14-5397C15F1EFC}"

    ' win7之前 VerticalResolution =900 HorizontalResolution =1600 CLSID ={4026492F-2F69-46B8-B9BF-5654FC07E423} LocalizedString =@firewall.cpl,-1001
    Public Const WindowsFirewall = "{4026492F-2F69-46B8-B9BF-5654FC07E423}"

    ' p shell:::{5ea4f148-308c-46d7-98a9-49041b1dd468}
    Public Const WindowsMobilityCenter = "{5ea4f148-308c-46d7-98a9-49041b1dd468}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={E95A4861-D57A-4be1-AD0F-35267E261739} LocalizedString =@SIDESHOW.CPL,-1
    Public Const WindowsSideShow = "{E95A4861-D57A-4be1-AD0F-35267E261739}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={8E0C279D-0BD1-43C3-9EBD-31C3DC5B8A77} LocalizedString =@cpl.dll,-4000
    Public Const WindowsToGo = "{8E0C279D-0BD1-43C3-9EBD-31C3DC5B8A77}"

    ' VerticalResolution =900 HorizontalResolution =1600 CLSID ={36eef7db-88ad-4e81-ad49-0e313f0c35f8} LocalizedString =@wuaucpl.cpl,-113
    Public Const WindowsUpdate = "{36eef7db-88ad-4e81-ad49-0e313f0c35f8}"

End Class

''' <summary>
''' Reflection helpers that treat a class's public Const fields as a lookup table, used with
''' SystemClassID to check a CLSID string or map it back to the constant's name. Both lookups ignore
''' letter case and report failure as False or the empty string instead of throwing.
''' </summary>
Public Class ConstantInClass
    ''' <summary>
    ''' 检测当前的值是否是Class类里面的常量的值
    ''' </summary>
    ''' <param name="ClassName">Class的名称</param>
    ''' <param name="ConstantValue">Class里面的常量的值</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsConstantValue(ByVal ClassName As Type, ByVal ConstantValue As String) As Boolean
        ' Any exception, including a Nothing ConstantValue failing on ToLower, lands in the empty
        ' Catch, and the method falls through to False.
        Try
            ' Only String-typed constants are gathered, so constants of other types in ClassName
            ' are never compared.
            Dim lst As List(Of String) = EnumConstantValues(Of String)(ClassName)
            For Each Value In lst
                ' Both sides are lower-cased, so "{bb64f8a7-bee7-4e1a-ab8d-7d8273f7fdb6}" matches
                ' ActionCenter even though the constant is written in upper case. The loop returns
                ' at the first hit.
                If Value.ToLower = ConstantValue.ToLower Then
                    Return True
                End If
            Next
        Catch ex As Exception

        End Try
        ' Reached when no constant matches, when the class has no string constants, or after an
        ' exception.
        Return False
    End Function

    ''' <summary>
    ''' 得到常量名称
    ''' </summary>
    ''' <param name="type"></param>
    ''' <param name="ConstantValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetConstantName(ByVal type As Type, ByVal ConstantValue As String) As String
        ' Unlike IsConstantValue, this scans the fields directly and compares the ToString of
        ' every constant, whatever its type. An exception, such as one from a Nothing
        ' ConstantValue, ends in the empty string.
        Try
            ' Public Or Static limits the search to shared public fields. Const fields are
            ' implicitly shared, so public constants are included while private ones are not.
            For Each fld As Reflection.FieldInfo In type.GetFields( _
              Reflection.BindingFlags.Public Or _
              Reflection.BindingFlags.Static)
                ' IsLiteral with IsInitOnly False selects compile-time constants and leaves out
                ' ReadOnly shared fields, whose values are set at run time.
                If fld.IsLiteral = True AndAlso fld.IsInitOnly = False Then
                    ' GetValue takes Nothing because the fields are shared and need no instance.
                    If fld.GetValue(Nothing).ToString.ToLower = ConstantValue.ToLower Then
                        ' The first match wins. For a value two constants share, such as
                        ' DateandTime and TimeandDate, the name returned depends on the order
                        ' GetFields yields, which reflection does not guarantee.
                        Return fld.Name
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        ' The empty string signals either no match or an error; callers cannot tell the two apart.
        Return ""
    End Function

    ''' <summary>
    ''' Collects the values of public shared constants whose runtime type is exactly T. The list is
    ''' always returned, possibly empty. If an exception occurs part way through, the values
    ''' gathered before it are kept.
    ''' </summary>
    Private Shared Function EnumConstantValues(Of T)(ByVal type As Type) As List(Of T)
        Dim result As New List(Of T)
        Try
            For Each fld As Reflection.FieldInfo In type.GetFields( _
              Reflection.BindingFlags.Public Or _
              Reflection.BindingFlags.Static)

                If fld.IsLiteral = True AndAlso fld.IsInitOnly = False Then
                    Dim obj As Object = fld.GetValue(Nothing)

                    ' The exact type test means a constant of a derived type, or one that would
                    ' need conversion, is skipped rather than cast. For T = String, every string
                    ' constant of SystemClassID qualifies.
                    If obj.GetType Is GetType(T) Then
                        result.Add(CType(obj, T))
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        Return result
    End Function

End Class

''' <summary>
''' Reads shell class data from HKEY_CLASSES_ROOT for a CLSID string such as those in SystemClassID.
''' Every method opens a key built from HKEY plus the CLSID. All but GetClassApplicationName and
''' GetClassIDByApplicationName retry under HKEY6432Node. Each method swallows all exceptions and
''' returns the empty string or Nothing.
''' </summary>
Public Class GetClassInfoFromClassID
    ''' <summary>
    ''' Returns the default value of the class's InProcServer32 subkey. When neither path opens,
    ''' SubKey stays Nothing, the GetValue call throws, and the Catch makes the result the empty
    ''' string.
    ''' </summary>
    Public Shared Function GetFilePath(ByVal ClassID As String) As String
        Try
            ' The path is HKEY, the CLSID and \InProcServer32 joined directly, so ClassID must
            ' carry its braces as the constants do.
            Dim SubKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(HKEY & ClassID & "\InProcServer32")
            If SubKey Is Nothing Then
                ' The second path is tried only when the first key is missing and
                ' DetectWindowsVersion.OSIs64bit is True. On other systems a missing key goes
                ' straight to the failure path.
                If DetectWindowsVersion.OSIs64bit = True Then
                    SubKey = Registry.ClassesRoot.OpenSubKey(HKEY6432Node & ClassID & "\InProcServer32")
                End If
            End If
            ' The empty-string default covers a key that exists but has no default value.
            Dim FilePath As String = SubKey.GetValue("", "").ToString()
            SubKey.Close()
            Return FilePath
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' 取得ClassID的名称
    ''' </summary>
    ''' <param name="ClassID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetClassName(ByVal ClassID As String) As String
        ' RetVal and DefaultValue are declared outside the Try so the fallback after it can still
        ' read them when the registry read or the resource resolution throws.
        Dim RetVal = ""
        Dim DefaultValue = ""
        Try
            Dim SubKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(HKEY & ClassID)
            If SubKey Is Nothing Then
                If DetectWindowsVersion.OSIs64bit = True Then
                    SubKey = Registry.ClassesRoot.OpenSubKey(HKEY6432Node & ClassID)
                End If
            End If

            ' DefaultValue is read first so that, once the key is found, the raw default text is
            ' available as the final fallback even if resolving an indirect string below fails.
            DefaultValue = SubKey.GetValue("", "").ToString
            Dim SysDisplayName = SubKey.GetValue(SystemDisplayName, "").ToString
            Dim LocalizedStr = SubKey.GetValue(LocalizedString, "").ToString
            SubKey.Close()
            ' Preference order is SystemDisplayName, then LocalizedString, each used only when it
            ' starts with IndirectString. Otherwise the default value goes to the resolver as is.
            ' For AutoPlay, whose LocalizedString is noted above its constant as a shell32.dll
            ' reference, the name comes from that resource unless SystemDisplayName qualifies
            ' first.
            If SysDisplayName <> "" AndAlso SysDisplayName.StartsWith(IndirectString) Then
                RetVal = GetResourceStringFromFile.GetResourceFromIndirectString(SysDisplayName)
            ElseIf LocalizedStr <> "" AndAlso LocalizedStr.StartsWith(IndirectString) Then
                RetVal = GetResourceStringFromFile.GetResourceFromIndirectString(LocalizedStr)
            Else
                ' The default value is passed even when it is plain text. If the resolver yields
                ' the empty string, the check after the Try substitutes the raw text.
                RetVal = GetResourceStringFromFile.GetResourceFromIndirectString(DefaultValue)
            End If
        Catch ex As Exception

        End Try
        ' Covers an unresolved resource and an exception alike. When the key could not be opened
        ' at all, both values are empty and the method returns the empty string.
        If RetVal = "" Then
            RetVal = DefaultValue
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Loads the icon named by the default value of the class's DefaultIcon subkey, passing
    ''' LargeIcon through to MyClsIcon.ExtractIcons. Returns Nothing when the key or value is
    ''' missing, or when the location cannot be split, converted or extracted.
    ''' </summary>
    Public Shared Function GetClassIcon(ByVal ClassID As String, LargeIcon As Boolean) As Icon
        Try
            Dim SubKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(HKEY & ClassID & "\DefaultIcon")
            If SubKey Is Nothing Then
                If DetectWindowsVersion.OSIs64bit = True Then
                    SubKey = Registry.ClassesRoot.OpenSubKey(HKEY6432Node & ClassID & "\DefaultIcon")
                End If
            End If
            Dim Value = SubKey.GetValue("", "").ToString
            SubKey.Close()
            If Value <> "" Then
                ' When the value starts with IndirectString, its first character is removed before
                ' splitting. The same three steps repeat in GetClassIconPath and
                ' GetClassIconIndex, so a change here must be made in all three to keep the
                ' reported path and index consistent with the loaded icon.
                If Value.StartsWith(IndirectString) Then
                    Value = Value.Remove(0, 1)
                End If
                Dim SplitArr = MyClsIcon.SplitPathIndex(Value)
                ' Element 0 is used as the file and element 1 is converted with CInt. A
                ' non-numeric index throws, and the Catch turns that into Nothing. In the sample
                ' DefaultIcon value above GetClassInfoTip, the part after the comma is -109. A
                ' negative number in the Windows file,index convention names a resource ID rather
                ' than a position.
                Return MyClsIcon.ExtractIcons(SplitArr(0), CInt(SplitArr(1)), LargeIcon)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns element 0 of the split DefaultIcon value, the same file GetClassIcon would load
    ''' from. Nothing is loaded here. The empty string means no key, no value, or an error.
    ''' </summary>
    Public Shared Function GetClassIconPath(ByVal ClassID As String) As String
        Dim RetVal = ""
        Try
            Dim SubKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(HKEY & ClassID & "\DefaultIcon")
            If SubKey Is Nothing Then
                If DetectWindowsVersion.OSIs64bit = True Then
                    SubKey = Registry.ClassesRoot.OpenSubKey(HKEY6432Node & ClassID & "\DefaultIcon")
                End If
            End If
            Dim Value = SubKey.GetValue("", "").ToString
            SubKey.Close()
            If Value <> "" Then
                If Value.StartsWith(IndirectString) Then
                    Value = Value.Remove(0, 1)
                End If
                Dim SplitArr = MyClsIcon.SplitPathIndex(Value)
                RetVal = SplitArr(0)
                Return RetVal
            End If
        Catch ex As Exception

        End Try
        ' Still empty here when the DefaultIcon value was empty or an exception occurred.
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns element 1 of the split DefaultIcon value as text, without the CInt conversion
    ''' GetClassIcon applies. So an index that makes GetClassIcon fail can still be reported here.
    ''' </summary>
    Public Shared Function GetClassIconIndex(ByVal ClassID As String) As String
        Dim RetVal = ""
        Try
            Dim SubKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(HKEY & ClassID & "\DefaultIcon")
            If SubKey Is Nothing Then
                If DetectWindowsVersion.OSIs64bit = True Then
                    SubKey = Registry.ClassesRoot.OpenSubKey(HKEY6432Node & ClassID & "\DefaultIcon")
                End If
            End If
            Dim Value = SubKey.GetValue("", "").ToString
            SubKey.Close()
            If Value <> "" Then
                If Value.StartsWith(IndirectString) Then
                    Value = Value.Remove(0, 1)
                End If
                Dim SplitArr = MyClsIcon.SplitPathIndex(Value)
                RetVal = SplitArr(1)
                Return RetVal
            End If
        Catch ex As Exception

        End Try
        Return RetVal
    End Function

    '[HKEY_CLASSES_ROOT\CLSID\{20d04fe0-3aea-1069-a2d8-08002b30309d}]
    '@="我的电脑"
    '"InfoTip"="存储、组织和维护文件，管理系统设置和使用打印机。"
    '[HKEY_CLASSES_ROOT\CLSID\{20d04fe0-3aea-1069-a2d8-08002b30309d}\DefaultIcon]
    '@="%SystemRoot%\\System32\\imageres.dll,-109"

    Public Shared Function GetClassInfoTip(ByVal ClassID As String) As String
        ' Resolves the class's InfoTip value only when it starts with IndirectString. Plain text,
        ' such as the sample InfoTip above, is not returned, and the result is the empty string,
        ' as it is for a missing key or value.
        Dim RetVal = ""
        Try
            Dim SubKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(HKEY & ClassID)
            If SubKey Is Nothing Then
                If DetectWindowsVersion.OSIs64bit = True Then
                    SubKey = Registry.ClassesRoot.OpenSubKey(HKEY6432Node & ClassID)
                End If
            End If
            Dim Value = SubKey.GetValue(InfoTipString, "").ToString
            SubKey.Close()
            If Value <> "" Then

                If Value.StartsWith(IndirectString) Then
                    RetVal = GetResourceStringFromFile.GetResourceFromIndirectString(Value)
                End If
            End If
        Catch ex As Exception

        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the class's ApplicationNameString value, or the empty string. Only the HKEY path is
    ''' tried, with no HKEY6432Node retry, so a class present only under that second path reads as
    ''' having no name. A missing key throws on GetValue, and the Catch returns the empty string.
    ''' </summary>
    Public Shared Function GetClassApplicationName(ByVal ClassID As String) As String
        Dim RetVal = ""
        Try
            Dim SubKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(HKEY & ClassID)
            ' GetValue returns Object, and assigning it to the String RetVal relies on implicit
            ' narrowing, which compiles only with Option Strict Off.
            RetVal = SubKey.GetValue(ApplicationNameString, "")
            SubKey.Close()
            Return RetVal
        Catch ex As Exception

        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Finds the first CLSID whose ApplicationNameString value equals ApplicationName, ignoring
    ''' case; this is the reverse of GetClassApplicationName. Candidates are the subkey names of the
    ''' IconView key. The empty string means no match or failure.
    ''' </summary>
    Public Shared Function GetClassIDByApplicationName(ByVal ApplicationName As String) As String
        Dim RetVal = ""
        Try
            ' If IconView cannot be opened, OpenSubKey returns Nothing and GetSubKeyNames throws,
            ' so the outer Catch returns the empty string without scanning.
            Dim AllApps = Registry.ClassesRoot.OpenSubKey(IconView).GetSubKeyNames
            For Each ClassID In AllApps
                Dim AppName = ""
                ' The inner Try keeps one unreadable or missing class key from ending the scan.
                ' That candidate is skipped with AppName left empty.
                Try
                    ' Each name listed under IconView is looked up under HKEY, not under IconView
                    ' itself, so only names that also exist as class keys there can match.
                    Using ClassKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(HKEY & ClassID)
                        AppName = ClassKey.GetValue(ApplicationNameString, "").ToString
                    End Using
                Catch ex As Exception

                End Try
                ' Empty names are skipped, so an empty ApplicationName never matches a class that
                ' lacks the value.
                If AppName <> "" Then
                    ' A Nothing ApplicationName throws here at the first non-empty AppName, and
                    ' the outer Catch then returns the empty string.
                    If AppName.ToLower = ApplicationName.ToLower Then
                        RetVal = ClassID
                        ' Stops at the first match. If two classes share an application name, the
                        ' one GetSubKeyNames lists first is returned.
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return RetVal
    End Function
End Class
