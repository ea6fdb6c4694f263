Imports DalnoZo.Radical

''' <summary>
''' A global file containing lots of PKEYs.
''' </summary>
Public Class PKEY

    ''' <summary>
    ''' Each field pairs a format GUID with a property number, and only the pair names a
    ''' property. Changing either half makes the field point at a different property, or at
    ''' none, and nothing warns at compile time. Every field is set by the type initializer, in
    ''' file order, before PKEY is first used. Each initializer does only New Guid and New
    ''' PROPERTYKEY with literals, and none reads another field, so entries can be reordered,
    ''' regrouped or added anywhere without changing any value. A GUID string that New Guid
    ''' cannot parse throws FormatException inside that initializer. It then surfaces as
    ''' TypeInitializationException on every later access to any PKEY member, so one bad literal
    ''' disables the whole table for the life of the process. These five share one GUID and use
    ''' 100 to 104, so a new key in this set needs a number not used under that GUID.
    ''' </summary>
    Public Shared Address_Country As New PROPERTYKEY(New Guid("C07B4199-E1DF-4493-B1E1-DE5946FB58F8"), 100)
    ''' <summary>
    ''' Country (100) and CountryCode (101) differ only in the number, as do Region (102) and
    ''' RegionCode (103). A slip of one in the number swaps a name key for its code key. The result
    ''' is still a well-formed key, so nothing in this class can catch it.
    ''' </summary>
    Public Shared Address_CountryCode As New PROPERTYKEY(New Guid("C07B4199-E1DF-4493-B1E1-DE5946FB58F8"), 101)
    Public Shared Address_Region As New PROPERTYKEY(New Guid("C07B4199-E1DF-4493-B1E1-DE5946FB58F8"), 102)
    Public Shared Address_RegionCode As New PROPERTYKEY(New Guid("C07B4199-E1DF-4493-B1E1-DE5946FB58F8"), 103)
    Public Shared Address_Town As New PROPERTYKEY(New Guid("C07B4199-E1DF-4493-B1E1-DE5946FB58F8"), 104)

    ''' <summary>
    ''' Under 64440490 this table uses every number from 2 to 10: Format 2, Media_Duration 3,
    ''' EncodingBitrate 4, SampleRate 5, SampleSize 6, ChannelCount 7, StreamNumber 8, StreamName 9
    ''' and Compression 10. The run has no gap, so a new key under this GUID has to go below 2 or
    ''' above 10. Media_Duration is listed far below with the Media_ keys, so scanning only the
    ''' Audio_ lines misses that 3 is taken.
    ''' </summary>
    Public Shared Audio_ChannelCount As New PROPERTYKEY(New Guid("64440490-4C8B-11D1-8B70-080036B11A03"), 7)
    ''' <summary>
    ''' Audio_Compression (64440490, 10) and Video_Compression (64440491, 10) share a number and
    ''' differ only in the last digit of the GUID's first group. Among the Audio_ and Video_ names
    ''' that match, this is the one pair where copying a line and changing that digit gives the
    ''' other key. For EncodingBitrate, SampleSize, StreamName and StreamNumber the numbers differ
    ''' as well.
    ''' </summary>
    Public Shared Audio_Compression As New PROPERTYKEY(New Guid("64440490-4C8B-11D1-8B70-080036B11A03"), 10)
    ''' <summary>
    ''' Audio_EncodingBitrate is (64440490, 4) while Video_EncodingBitrate is (64440491, 8). The
    ''' sibling GUIDs 6444048F, 64440490, 64440491 and 64440492 all share everything after the first
    ''' group and differ only at its end. Read the whole first group, not just its opening digits,
    ''' to tell these sets apart.
    ''' </summary>
    Public Shared Audio_EncodingBitrate As New PROPERTYKEY(New Guid("64440490-4C8B-11D1-8B70-080036B11A03"), 4)
    Public Shared Audio_Format As New PROPERTYKEY(New Guid("64440490-4C8B-11D1-8B70-080036B11A03"), 2)
    ''' <summary>
    ''' The Audio_ prefix does not imply the shared audio GUID: this key and Audio_PeakValue
    ''' each have their own GUID with number 100. Copy both halves of every entry and never
    ''' infer the GUID from the name.
    ''' </summary>
    Public Shared Audio_IsVariableBitRate As New PROPERTYKEY(New Guid("E6822FEE-8C17-4D62-823C-8E9CFCBD1D5C"), 100)
    Public Shared Audio_PeakValue As New PROPERTYKEY(New Guid("2579E5D0-1116-4084-BD9A-9B4F7CB4DF5E"), 100)
    ''' <summary>
    ''' SampleRate (5) sits between EncodingBitrate (4) and SampleSize (6) under 64440490.
    ''' Video_FrameRate is a separate key under 64440491 with 6, so the rate keys of the two sets
    ''' share neither GUID nor number.
    ''' </summary>
    Public Shared Audio_SampleRate As New PROPERTYKEY(New Guid("64440490-4C8B-11D1-8B70-080036B11A03"), 5)
    Public Shared Audio_SampleSize As New PROPERTYKEY(New Guid("64440490-4C8B-11D1-8B70-080036B11A03"), 6)
    ''' <summary>
    ''' The stream keys swap places between the sets. Audio_StreamName is 9 and Audio_StreamNumber
    ''' is 8 here, while Video_StreamName is 2 and Video_StreamNumber is 11 under 64440491.
    ''' Audio_SampleSize is 6 against Video_SampleSize 9. None of these can be found by copying an
    ''' Audio_ line and changing only the GUID.
    ''' </summary>
    Public Shared Audio_StreamName As New PROPERTYKEY(New Guid("64440490-4C8B-11D1-8B70-080036B11A03"), 9)
    Public Shared Audio_StreamNumber As New PROPERTYKEY(New Guid("64440490-4C8B-11D1-8B70-080036B11A03"), 8)

    ''' <summary>
    ''' Every Calendar_ entry here pairs its own GUID with 100, so two Calendar_ keys never differ
    ''' by number, only by GUID. A GUID pasted twice in this block would make two names refer to one
    ''' property without any error.
    ''' </summary>
    Public Shared Calendar_Duration As New PROPERTYKEY(New Guid("293CA35A-09AA-4DD2-B180-1FE245728A52"), 100)
    Public Shared Calendar_IsOnline As New PROPERTYKEY(New Guid("BFEE9149-E3E2-49A7-A862-C05988145CEC"), 100)
    Public Shared Calendar_IsRecurring As New PROPERTYKEY(New Guid("315B9C8D-80A9-4EF9-AE16-8E746DA51D70"), 100)
    ''' <summary>
    ''' Calendar_Location (F6272D18, 100) and Supplemental_Location (0C73B141, 5) are unrelated keys
    ''' despite the shared suffix.
    ''' </summary>
    Public Shared Calendar_Location As New PROPERTYKEY(New Guid("F6272D18-CECC-40B1-B26A-3911717AA7BD"), 100)
    ''' <summary>
    ''' The attendee keys come as address and name pairs, optional and required, and all four have
    ''' separate GUIDs. OrganizerAddress and OrganizerName are separate too. Pairing by name gives
    ''' no shared GUID to copy, so each of these six is entered on its own.
    ''' </summary>
    Public Shared Calendar_OptionalAttendeeAddresses As New PROPERTYKEY(New Guid("D55BAE5A-3892-417A-A649-C6AC5AAAEAB3"), 100)
    Public Shared Calendar_OptionalAttendeeNames As New PROPERTYKEY(New Guid("09429607-582D-437F-84C3-DE93A2B24C3C"), 100)
    Public Shared Calendar_OrganizerAddress As New PROPERTYKEY(New Guid("744C8242-4DF5-456C-AB9E-014EFB9021E3"), 100)
    Public Shared Calendar_OrganizerName As New PROPERTYKEY(New Guid("AAA660F9-9865-458E-B484-01BC7FE3973E"), 100)
    Public Shared Calendar_ReminderTime As New PROPERTYKEY(New Guid("72FC5BA4-24F9-4011-9F3F-ADD27AFAD818"), 100)
    Public Shared Calendar_RequiredAttendeeAddresses As New PROPERTYKEY(New Guid("0BA7D6C3-568D-4159-AB91-781A91FB71E5"), 100)
    Public Shared Calendar_RequiredAttendeeNames As New PROPERTYKEY(New Guid("B33AF30B-F552-4584-936C-CB93E5CDA29F"), 100)
    Public Shared Calendar_Resources As New PROPERTYKEY(New Guid("00F58A38-C54B-4C40-8696-97235980EAE1"), 100)
    Public Shared Calendar_ResponseStatus As New PROPERTYKEY(New Guid("188C1F91-3C40-4132-9EC5-D8B03B72A8A2"), 100)
    ''' <summary>
    ''' ShowTimeAs and ShowTimeAsText have separate GUIDs (5BF396D4 and 53DA57CF), the same split
    ''' the Text companion keys further down use.
    ''' </summary>
    Public Shared Calendar_ShowTimeAs As New PROPERTYKEY(New Guid("5BF396D4-5EB2-466F-BDE9-2FB3F2361D6E"), 100)
    Public Shared Calendar_ShowTimeAsText As New PROPERTYKEY(New Guid("53DA57CF-62C0-45C4-81DE-7610BCEFD7F5"), 100)

    ''' <summary>
    ''' E3E0584C is shared across prefixes: Message_ keys, Contact_WebPage, FlagStatus,
    ''' Importance, IsRead, ItemFolderPathDisplay and ItemPathDisplay all use it. In this table
    ''' it carries 2 to 7 and 9 to 21. Check every prefix before taking a number under it.
    ''' </summary>
    Public Shared Communication_AccountName As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 9)
    Public Shared Communication_DateItemExpires As New PROPERTYKEY(New Guid("428040AC-A177-4C8A-9760-F6F761227F9A"), 100)
    Public Shared Communication_Direction As New PROPERTYKEY(New Guid("8E531030-B960-4346-AE0D-66BC9A86FB94"), 100)
    Public Shared Communication_FollowupIconIndex As New PROPERTYKEY(New Guid("83A6347E-6FE4-4F40-BA9C-C4865240D1F4"), 100)
    Public Shared Communication_HeaderItem As New PROPERTYKEY(New Guid("C9C34F84-2241-4401-B607-BD20ED75AE7F"), 100)
    Public Shared Communication_PolicyTag As New PROPERTYKEY(New Guid("EC0B4191-AB0B-4C66-90B6-C6637CDEBBAB"), 100)
    Public Shared Communication_SecurityFlags As New PROPERTYKEY(New Guid("8619A4B6-9F4D-4429-8C0F-B996CA59E335"), 100)
    ''' <summary>
    ''' Communication_Suffix (807B653A, 100) and Contact_Suffix (176DC63C, 73) are separate keys.
    ''' </summary>
    Public Shared Communication_Suffix As New PROPERTYKEY(New Guid("807B653A-9E91-43EF-8F97-11CE04EE20C5"), 100)
    ''' <summary>
    ''' Communication_TaskStatus and Communication_TaskStatusText have separate GUIDs.
    ''' Task_CompletionStatus (084D8A0A, 100) further down is a third, unrelated key.
    ''' </summary>
    Public Shared Communication_TaskStatus As New PROPERTYKEY(New Guid("BE1A72C6-9A1D-46B7-AFE7-AFAF8CEF4999"), 100)
    Public Shared Communication_TaskStatusText As New PROPERTYKEY(New Guid("A6744477-C237-475B-A075-54F34498292A"), 100)

    ''' <summary>
    ''' Under 9B174B35 the table uses FreeSpace 2, Capacity 3, Volume_FileSystem 4, PercentFull 5,
    ''' this key 7 and Volume_IsRoot 10. These six are spread through the file under three naming
    ''' styles, Computer_, Volume_ and no prefix, so every one has to be found before picking a new
    ''' number. 6, 8 and 9 are unused here.
    ''' </summary>
    Public Shared Computer_DecoratedFreeSpace As New PROPERTYKEY(New Guid("9B174B35-40FF-11D2-A27E-00C04FC30871"), 7)

    ''' <summary>
    ''' The three account-picture keys share one GUID with 2, 3 and 4.
    ''' </summary>
    Public Shared Contact_AccountPictureDynamicVideo As New PROPERTYKEY(New Guid("0B8BB018-2725-4B44-92BA-7933AEB2DDE7"), 2)
    Public Shared Contact_AccountPictureLarge As New PROPERTYKEY(New Guid("0B8BB018-2725-4B44-92BA-7933AEB2DDE7"), 3)
    Public Shared Contact_AccountPictureSmall As New PROPERTYKEY(New Guid("0B8BB018-2725-4B44-92BA-7933AEB2DDE7"), 4)
    ''' <summary>
    ''' Contact_ keys come in three layouts: their own GUID with 100, the shared 176DC63C with
    ''' small scattered numbers, and the numbered blocks under A7B6F596 and 00F63DD8. Check
    ''' which layout a neighbour uses before copying it for a new entry.
    ''' </summary>
    Public Shared Contact_Anniversary As New PROPERTYKEY(New Guid("9AD5BADB-CEA7-4470-A03D-B84E51B9949E"), 100)
    ''' <summary>
    ''' AssistantName and AssistantTelephone are two own-GUID keys with 100. Nothing in this table
    ''' links them to the telephone keys under 176DC63C.
    ''' </summary>
    Public Shared Contact_AssistantName As New PROPERTYKEY(New Guid("CD102C9C-5540-4A88-A6F6-64E4981C8CD1"), 100)
    Public Shared Contact_AssistantTelephone As New PROPERTYKEY(New Guid("9A93244D-A7AD-4FF8-9B99-45EE4CC09AF6"), 100)
    ''' <summary>
    ''' Under 176DC63C this table uses JobTitle 6, OfficeLocation 7, HomeTelephone 20,
    ''' PrimaryTelephone 25, MobileTelephone 35, Birthday 47, PrimaryEmailAddress 48,
    ''' HomeAddressCity 65, PersonalTitle 69, MiddleName 71, Suffix 73, NickName 74 and Prefix
    ''' 75. A new number under this GUID has to avoid all of them.
    ''' </summary>
    Public Shared Contact_Birthday As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 47)
    ''' <summary>
    ''' Contact_BusinessAddress, Contact_HomeAddress (98F98354), Contact_OtherAddress (508161FA) and
    ''' Contact_MailingAddress (C0AC206A) each pair a private GUID with 100. None of them shares a
    ''' GUID with the single-value part keys or with the numbered A7B6F596 slots, so nothing here
    ''' relates these four to those keys.
    ''' </summary>
    Public Shared Contact_BusinessAddress As New PROPERTYKEY(New Guid("730FB6DD-CF7C-426B-A03F-BD166CC9EE24"), 100)
    ''' <summary>
    ''' Every A7B6F596 entry in this table follows one layout. The number is the base plus 5
    ''' times (slot minus 1) plus the field offset. The bases are Home 101, Business 116 and
    ''' Other 131. The offsets are Street 0, Locality 1, Region 2, Country 3 and PostalCode 4.
    ''' For Business address 2 Country this gives 116 + 5 + 3 = 124, and for Other address 3
    ''' PostalCode 131 + 10 + 4 = 145. The entries are listed alphabetically, so the numbers are
    ''' not in numeric order in the file.
    ''' </summary>
    Public Shared Contact_BusinessAddress1Country As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 119)
    ''' <summary>
    ''' Locality, not City, is the second field in each numbered slot: BusinessAddress1Locality is
    ''' 116 + 0 + 1 = 117. The single-value keys below call that field City, so searching for City
    ''' misses the slot keys.
    ''' </summary>
    Public Shared Contact_BusinessAddress1Locality As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 117)
    ''' <summary>
    ''' PostalCode is the last field of a slot, so BusinessAddress1PostalCode at 120 is 116 + 4. The
    ''' next slot starts one higher, at 121 for BusinessAddress2Street.
    ''' </summary>
    Public Shared Contact_BusinessAddress1PostalCode As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 120)
    Public Shared Contact_BusinessAddress1Region As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 118)
    ''' <summary>
    ''' Street at offset 0 gives each slot's first number. Business slot 1 is 116, slot 2 is 121 and
    ''' slot 3 is 126, exactly 5 apart.
    ''' </summary>
    Public Shared Contact_BusinessAddress1Street As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 116)
    Public Shared Contact_BusinessAddress2Country As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 124)
    Public Shared Contact_BusinessAddress2Locality As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 122)
    Public Shared Contact_BusinessAddress2PostalCode As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 125)
    Public Shared Contact_BusinessAddress2Region As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 123)
    Public Shared Contact_BusinessAddress2Street As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 121)
    ''' <summary>
    ''' Business slot 3 ends at 130 (126 + 4). The next number, 131, is the Other base, so the Home,
    ''' Business and Other ranges touch with no gap between them.
    ''' </summary>
    Public Shared Contact_BusinessAddress3Country As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 129)
    Public Shared Contact_BusinessAddress3Locality As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 127)
    Public Shared Contact_BusinessAddress3PostalCode As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 130)
    Public Shared Contact_BusinessAddress3Region As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 128)
    Public Shared Contact_BusinessAddress3Street As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 126)
    ''' <summary>
    ''' The single-value BusinessAddress keys each have their own GUID with 100 and are separate
    ''' from the numbered Address1 to 3 slots above. This table records no link between the two
    ''' sets.
    ''' </summary>
    Public Shared Contact_BusinessAddressCity As New PROPERTYKEY(New Guid("402B5934-EC5A-48C3-93E6-85E86A2D934E"), 100)
    ''' <summary>
    ''' BusinessAddressCountry (B0B87314, 100) is a different key from BusinessAddress1Country
    ''' (A7B6F596, 119). Editing one entry leaves the other unchanged.
    ''' </summary>
    Public Shared Contact_BusinessAddressCountry As New PROPERTYKEY(New Guid("B0B87314-FCF6-4FEB-8DFF-A50DA6AF561C"), 100)
    Public Shared Contact_BusinessAddressPostalCode As New PROPERTYKEY(New Guid("E1D4A09E-D758-4CD1-B6EC-34A8B5A73F80"), 100)
    ''' <summary>
    ''' PostOfficeBox appears only in the single-value sets: Business, Home, Other and Primary, each
    ''' with its own GUID and 100. The numbered A7B6F596 slots have no PostOfficeBox field, and
    ''' their five offsets stop at PostalCode.
    ''' </summary>
    Public Shared Contact_BusinessAddressPostOfficeBox As New PROPERTYKEY(New Guid("BC4E71CE-17F9-48D5-BEE9-021DF0EA5409"), 100)
    ''' <summary>
    ''' The single-value sets call the region field State, while the numbered slots call it Region
    ''' at offset 2. BusinessAddressState (446F787F, 100) and BusinessAddress1Region (A7B6F596, 118)
    ''' are different keys.
    ''' </summary>
    Public Shared Contact_BusinessAddressState As New PROPERTYKEY(New Guid("446F787F-10C4-41CB-A6C4-4D0343551597"), 100)
    Public Shared Contact_BusinessAddressStreet As New PROPERTYKEY(New Guid("DDD1460F-C0BF-4553-8CE4-10433C908FB0"), 100)
    ''' <summary>
    ''' The email keys use two layouts. BusinessEmailAddresses, HomeEmailAddresses,
    ''' OtherEmailAddresses, EmailAddress, EmailAddress2, EmailAddress3 and EmailAddresses each have
    ''' their own GUID with 100. PrimaryEmailAddress instead sits under 176DC63C with 48.
    ''' </summary>
    Public Shared Contact_BusinessEmailAddresses As New PROPERTYKEY(New Guid("F271C659-7E5E-471F-BA25-7F77B286F836"), 100)
    Public Shared Contact_BusinessFaxNumber As New PROPERTYKEY(New Guid("91EFF6F3-2E27-42CA-933E-7C999FBE310B"), 100)
    Public Shared Contact_BusinessHomePage As New PROPERTYKEY(New Guid("56310920-2491-4919-99CE-EADB06FAFDB2"), 100)
    ''' <summary>
    ''' BusinessTelephone has its own GUID with 100, but HomeTelephone (20), PrimaryTelephone (25)
    ''' and MobileTelephone (35) share 176DC63C. CarTelephone, CallbackTelephone,
    ''' CompanyMainTelephone, PagerTelephone, AssistantTelephone and TTYTDDTelephone each have their
    ''' own GUID with 100.
    ''' </summary>
    Public Shared Contact_BusinessTelephone As New PROPERTYKEY(New Guid("6A15E5A0-0A1E-4CD7-BB8C-D2F1B0C929BC"), 100)
    Public Shared Contact_CallbackTelephone As New PROPERTYKEY(New Guid("BF53D1C3-49E0-4F7F-8567-5A821D8AC542"), 100)
    Public Shared Contact_CarTelephone As New PROPERTYKEY(New Guid("8FDC6DEA-B929-412B-BA90-397A257465FE"), 100)
    ''' <summary>
    ''' Contact_Children (D4729704, 100) is unrelated to Devices_Children (4340A6C5, 9) and
    ''' Devices_AepContainer_Children (0BBA1EDE, 2).
    ''' </summary>
    Public Shared Contact_Children As New PROPERTYKEY(New Guid("D4729704-8EF1-43EF-9024-2BD381187FD5"), 100)
    Public Shared Contact_CompanyMainTelephone As New PROPERTYKEY(New Guid("8589E481-6040-473D-B171-7FA89C2708ED"), 100)
    ''' <summary>
    ''' The four ConnectedService keys share only the name prefix; each has a separate GUID with
    ''' 100.
    ''' </summary>
    Public Shared Contact_ConnectedServiceDisplayName As New PROPERTYKEY(New Guid("39B77F4F-A104-4863-B395-2DB2AD8F7BC1"), 100)
    Public Shared Contact_ConnectedServiceIdentities As New PROPERTYKEY(New Guid("80F41EB8-AFC4-4208-AA5F-CCE21A627281"), 100)
    Public Shared Contact_ConnectedServiceName As New PROPERTYKEY(New Guid("B5C84C9E-5927-46B5-A3CC-933C21B78469"), 100)
    Public Shared Contact_ConnectedServiceSupportedActions As New PROPERTYKEY(New Guid("A19FB7A9-024B-4371-A8BF-4D29C3E4E9C9"), 100)
    Public Shared Contact_DataSuppliers As New PROPERTYKEY(New Guid("9660C283-FC3A-4A08-A096-EED3AAC46DA2"), 100)
    ''' <summary>
    ''' Contact_Department (FC9F7306, 100) is separate from the three JobInfo Department keys under
    ''' 00F63DD8, which use 106, 113 and 119.
    ''' </summary>
    Public Shared Contact_Department As New PROPERTYKEY(New Guid("FC9F7306-FF8F-4D49-9FB6-3FFE5C0951EC"), 100)
    ''' <summary>
    ''' DisplayBusinessPhoneNumbers and its three Display siblings each take their own GUID with
    ''' 100. None shares a GUID with a single telephone key or with PhoneNumbersCanonical (D042D2A1,
    ''' 100).
    ''' </summary>
    Public Shared Contact_DisplayBusinessPhoneNumbers As New PROPERTYKEY(New Guid("364028DA-D895-41FE-A584-302B1BB70A76"), 100)
    Public Shared Contact_DisplayHomePhoneNumbers As New PROPERTYKEY(New Guid("5068BCDF-D697-4D85-8C53-1F1CDAB01763"), 100)
    Public Shared Contact_DisplayMobilePhoneNumbers As New PROPERTYKEY(New Guid("9CB0C358-9D7A-46B1-B466-DCC6F1A3D93D"), 100)
    Public Shared Contact_DisplayOtherPhoneNumbers As New PROPERTYKEY(New Guid("03089873-8EE8-4191-BD60-D31F72B7900B"), 100)
    ''' <summary>
    ''' EmailAddress, EmailAddress2 and EmailAddress3 look like a numbered series but use three
    ''' unrelated GUIDs, each with 100. Unlike Webpage2 and Webpage3, they are not neighbouring
    ''' numbers under one GUID.
    ''' </summary>
    Public Shared Contact_EmailAddress As New PROPERTYKEY(New Guid("F8FA7FA3-D12B-4785-8A4E-691A94F7A3E7"), 100)
    Public Shared Contact_EmailAddress2 As New PROPERTYKEY(New Guid("38965063-EDC8-4268-8491-B7723172CF29"), 100)
    Public Shared Contact_EmailAddress3 As New PROPERTYKEY(New Guid("644D37B4-E1B3-4BAD-B099-7E7C04966ACA"), 100)
    Public Shared Contact_EmailAddresses As New PROPERTYKEY(New Guid("84D8F337-981D-44B3-9615-C7596DBA17E3"), 100)
    Public Shared Contact_EmailName As New PROPERTYKEY(New Guid("CC6F4F24-6083-4BD4-8754-674D0DE87AB8"), 100)
    Public Shared Contact_FileAsName As New PROPERTYKEY(New Guid("F1A24AA7-9CA7-40F6-89EC-97DEF9FFE8DB"), 100)
    ''' <summary>
    ''' FirstName (14977844) and LastName (8F367200) have their own GUIDs with 100, while MiddleName
    ''' sits under 176DC63C with 71. The three name parts therefore follow two layouts.
    ''' </summary>
    Public Shared Contact_FirstName As New PROPERTYKEY(New Guid("14977844-6B49-4AAD-A714-A4513BF60460"), 100)
    Public Shared Contact_FullName As New PROPERTYKEY(New Guid("635E9051-50A5-4BA2-B9DB-4ED056C77296"), 100)
    Public Shared Contact_Gender As New PROPERTYKEY(New Guid("3C8CEE58-D4F0-4CF9-B756-4E5D24447BCD"), 100)
    ''' <summary>
    ''' GenderValue shares Gender's GUID and differs only by number, 101 against 100.
    ''' </summary>
    Public Shared Contact_GenderValue As New PROPERTYKEY(New Guid("3C8CEE58-D4F0-4CF9-B756-4E5D24447BCD"), 101)
    Public Shared Contact_Hobbies As New PROPERTYKEY(New Guid("5DC2253F-5E11-4ADF-9CFE-910DD01E3E70"), 100)
    Public Shared Contact_HomeAddress As New PROPERTYKEY(New Guid("98F98354-617A-46B8-8560-5B1B64BF1F89"), 100)
    ''' <summary>
    ''' The Home slots are the first block under A7B6F596, with base 101. HomeAddress1Country is 101
    ''' + 0 + 3 = 104, and HomeAddress2Street is 101 + 5 + 0 = 106.
    ''' </summary>
    Public Shared Contact_HomeAddress1Country As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 104)
    Public Shared Contact_HomeAddress1Locality As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 102)
    Public Shared Contact_HomeAddress1PostalCode As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 105)
    Public Shared Contact_HomeAddress1Region As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 103)
    Public Shared Contact_HomeAddress1Street As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 101)
    ''' <summary>
    ''' HomeAddress2Country is 101 + 5 + 3 = 109, the same offset as slot 1's 104 moved up by one
    ''' slot of 5.
    ''' </summary>
    Public Shared Contact_HomeAddress2Country As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 109)
    Public Shared Contact_HomeAddress2Locality As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 107)
    Public Shared Contact_HomeAddress2PostalCode As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 110)
    Public Shared Contact_HomeAddress2Region As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 108)
    Public Shared Contact_HomeAddress2Street As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 106)
    ''' <summary>
    ''' HomeAddress3Country is 101 + 10 + 3 = 114. HomeAddress3PostalCode at 115 is the last Home
    ''' number, and 116 starts the Business block.
    ''' </summary>
    Public Shared Contact_HomeAddress3Country As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 114)
    Public Shared Contact_HomeAddress3Locality As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 112)
    Public Shared Contact_HomeAddress3PostalCode As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 115)
    Public Shared Contact_HomeAddress3Region As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 113)
    Public Shared Contact_HomeAddress3Street As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 111)
    ''' <summary>
    ''' Unlike the other single-value HomeAddress keys, which have their own GUIDs with 100,
    ''' HomeAddressCity sits under 176DC63C with 65. A family of names does not guarantee a
    ''' common layout.
    ''' </summary>
    Public Shared Contact_HomeAddressCity As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 65)
    ''' <summary>
    ''' HomeAddressCountry, PostalCode, PostOfficeBox, State and Street all take private GUIDs with
    ''' 100. In this group City (176DC63C, 65) is the one key whose number is not 100.
    ''' </summary>
    Public Shared Contact_HomeAddressCountry As New PROPERTYKEY(New Guid("08A65AA1-F4C9-43DD-9DDF-A33D8E7EAD85"), 100)
    Public Shared Contact_HomeAddressPostalCode As New PROPERTYKEY(New Guid("8AFCC170-8A46-4B53-9EEE-90BAE7151E62"), 100)
    Public Shared Contact_HomeAddressPostOfficeBox As New PROPERTYKEY(New Guid("7B9F6399-0A3F-4B12-89BD-4ADC51C918AF"), 100)
    Public Shared Contact_HomeAddressState As New PROPERTYKEY(New Guid("C89A23D0-7D6D-4EB8-87D4-776A82D493E5"), 100)
    Public Shared Contact_HomeAddressStreet As New PROPERTYKEY(New Guid("0ADEF160-DB3F-4308-9A21-06237B16FA2A"), 100)
    Public Shared Contact_HomeEmailAddresses As New PROPERTYKEY(New Guid("56C90E9D-9D46-4963-886F-2E1CD9A694EF"), 100)
    Public Shared Contact_HomeFaxNumber As New PROPERTYKEY(New Guid("660E04D6-81AB-4977-A09F-82313113AB26"), 100)
    ''' <summary>
    ''' HomeTelephone is 20 under 176DC63C, between OfficeLocation 7 and PrimaryTelephone 25 in that
    ''' GUID's numbering, though it is listed here among the Home keys.
    ''' </summary>
    Public Shared Contact_HomeTelephone As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 20)
    Public Shared Contact_IMAddress As New PROPERTYKEY(New Guid("D68DBD8A-3374-4B81-9972-3EC30682DB3D"), 100)
    Public Shared Contact_Initials As New PROPERTYKEY(New Guid("F3D8F40D-50CB-44A2-9718-40CB9119495D"), 100)
    ''' <summary>
    ''' The three Japanese phonetic keys share one GUID with 2, 3 and 4.
    ''' </summary>
    Public Shared Contact_JA_CompanyNamePhonetic As New PROPERTYKEY(New Guid("897B3694-FE9E-43E6-8066-260F590C0100"), 2)
    Public Shared Contact_JA_FirstNamePhonetic As New PROPERTYKEY(New Guid("897B3694-FE9E-43E6-8066-260F590C0100"), 3)
    Public Shared Contact_JA_LastNamePhonetic As New PROPERTYKEY(New Guid("897B3694-FE9E-43E6-8066-260F590C0100"), 4)
    ''' <summary>
    ''' The 00F63DD8 numbers follow no fixed stride, so none can be computed from the slot
    ''' index. Job1 uses YomiCompanyName 101, CompanyName 102, Title 103, OfficeLocation 104,
    ''' Manager 105 and Department 106. Job2 runs 107 to 113 and skips 111, so its Manager is
    ''' 112. Job3 runs 114 to 119. CompanyAddress uses 120, 121 and 123, and Contact_Webpage2
    ''' and Contact_Webpage3 use 124 and 125. Copy each value exactly.
    ''' </summary>
    Public Shared Contact_JobInfo1CompanyAddress As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 120)
    ''' <summary>
    ''' Between 101 and 125, only 111 and 122 are unused under 00F63DD8 in this table. A new key
    ''' under this GUID has to take one of those two or fall outside the range.
    ''' </summary>
    Public Shared Contact_JobInfo1CompanyName As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 102)
    Public Shared Contact_JobInfo1Department As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 106)
    Public Shared Contact_JobInfo1Manager As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 105)
    Public Shared Contact_JobInfo1OfficeLocation As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 104)
    Public Shared Contact_JobInfo1Title As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 103)
    Public Shared Contact_JobInfo1YomiCompanyName As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 101)
    ''' <summary>
    ''' Job2 sits 6 above Job1 for its first four fields: YomiCompanyName 101 to 107 and
    ''' OfficeLocation 104 to 110. It sits 7 above for Manager (105 to 112) and Department (106 to
    ''' 113), because 111 is skipped.
    ''' </summary>
    Public Shared Contact_JobInfo2CompanyAddress As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 121)
    Public Shared Contact_JobInfo2CompanyName As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 108)
    Public Shared Contact_JobInfo2Department As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 113)
    Public Shared Contact_JobInfo2Manager As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 112)
    Public Shared Contact_JobInfo2OfficeLocation As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 110)
    Public Shared Contact_JobInfo2Title As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 109)
    Public Shared Contact_JobInfo2YomiCompanyName As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 107)
    ''' <summary>
    ''' Job3 sits exactly 13 above Job1 in every field but CompanyAddress: YomiCompanyName 101
    ''' becomes 114, Title 103 becomes 116 and Department 106 becomes 119. CompanyAddress does not
    ''' follow that step, running 120, 121 and then 123.
    ''' </summary>
    Public Shared Contact_JobInfo3CompanyAddress As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 123)
    Public Shared Contact_JobInfo3CompanyName As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 115)
    Public Shared Contact_JobInfo3Department As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 119)
    Public Shared Contact_JobInfo3Manager As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 118)
    Public Shared Contact_JobInfo3OfficeLocation As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 117)
    Public Shared Contact_JobInfo3Title As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 116)
    Public Shared Contact_JobInfo3YomiCompanyName As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 114)
    ''' <summary>
    ''' JobTitle (176DC63C, 6) is a different key from JobInfo1Title (00F63DD8, 103), even
    ''' though the names are close.
    ''' </summary>
    Public Shared Contact_JobTitle As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 6)
    Public Shared Contact_Label As New PROPERTYKEY(New Guid("97B0AD89-DF49-49CC-834E-660974FD755B"), 100)
    Public Shared Contact_LastName As New PROPERTYKEY(New Guid("8F367200-C270-457C-B1D4-E07C5BCD90C7"), 100)
    Public Shared Contact_MailingAddress As New PROPERTYKEY(New Guid("C0AC206A-827E-4650-95AE-77E2BB74FCC9"), 100)
    ''' <summary>
    ''' MiddleName 71 sits between PersonalTitle 69 and Suffix 73 in the 176DC63C numbering, with
    ''' NickName 74 and Prefix 75 right after. 70 and 72 are unused under this GUID in the table.
    ''' </summary>
    Public Shared Contact_MiddleName As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 71)
    Public Shared Contact_MobileTelephone As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 35)
    Public Shared Contact_NickName As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 74)
    ''' <summary>
    ''' Contact_OfficeLocation (176DC63C, 7) differs from the three JobInfo OfficeLocation keys
    ''' under 00F63DD8, which use 104, 110 and 117.
    ''' </summary>
    Public Shared Contact_OfficeLocation As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 7)
    Public Shared Contact_OtherAddress As New PROPERTYKEY(New Guid("508161FA-313B-43D5-83A1-C1ACCF68622C"), 100)
    ''' <summary>
    ''' The Other slots start at base 131, so OtherAddress1Country is 131 + 0 + 3 = 134.
    ''' </summary>
    Public Shared Contact_OtherAddress1Country As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 134)
    Public Shared Contact_OtherAddress1Locality As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 132)
    Public Shared Contact_OtherAddress1PostalCode As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 135)
    Public Shared Contact_OtherAddress1Region As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 133)
    Public Shared Contact_OtherAddress1Street As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 131)
    Public Shared Contact_OtherAddress2Country As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 139)
    Public Shared Contact_OtherAddress2Locality As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 137)
    Public Shared Contact_OtherAddress2PostalCode As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 140)
    ''' <summary>
    ''' A number can also be read back to its slot. 138 minus the Other base 131 is 7, and 7 divided
    ''' by 5 is 1 remainder 2. The slot is therefore 1 + 1 = 2, and offset 2 is Region, which gives
    ''' OtherAddress2Region.
    ''' </summary>
    Public Shared Contact_OtherAddress2Region As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 138)
    Public Shared Contact_OtherAddress2Street As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 136)
    Public Shared Contact_OtherAddress3Country As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 144)
    Public Shared Contact_OtherAddress3Locality As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 142)
    ''' <summary>
    ''' OtherAddress3PostalCode at 145 is 131 + 10 + 4, the highest A7B6F596 number. Every value
    ''' from 101 to 145 is taken by the 45 slot keys (3 kinds, 3 slots, 5 fields each), so a new key
    ''' under this GUID has to fall outside that range.
    ''' </summary>
    Public Shared Contact_OtherAddress3PostalCode As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 145)
    Public Shared Contact_OtherAddress3Region As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 143)
    Public Shared Contact_OtherAddress3Street As New PROPERTYKEY(New Guid("A7B6F596-D678-4BC1-B05F-0203D27E8AA1"), 141)
    ''' <summary>
    ''' Of the four City keys, BusinessAddressCity, OtherAddressCity and PrimaryAddressCity each
    ''' have their own GUID with 100. HomeAddressCity is the only one under 176DC63C.
    ''' </summary>
    Public Shared Contact_OtherAddressCity As New PROPERTYKEY(New Guid("6E682923-7F7B-4F0C-A337-CFCA296687BF"), 100)
    Public Shared Contact_OtherAddressCountry As New PROPERTYKEY(New Guid("8F167568-0AAE-4322-8ED9-6055B7B0E398"), 100)
    Public Shared Contact_OtherAddressPostalCode As New PROPERTYKEY(New Guid("95C656C1-2ABF-4148-9ED3-9EC602E3B7CD"), 100)
    Public Shared Contact_OtherAddressPostOfficeBox As New PROPERTYKEY(New Guid("8B26EA41-058F-43F6-AECC-4035681CE977"), 100)
    Public Shared Contact_OtherAddressState As New PROPERTYKEY(New Guid("71B377D6-E570-425F-A170-809FAE73E54E"), 100)
    Public Shared Contact_OtherAddressStreet As New PROPERTYKEY(New Guid("FF962609-B7D6-4999-862D-95180D529AEA"), 100)
    Public Shared Contact_OtherEmailAddresses As New PROPERTYKEY(New Guid("11D6336B-38C4-4EC9-84D6-EB38D0B150AF"), 100)
    Public Shared Contact_PagerTelephone As New PROPERTYKEY(New Guid("D6304E01-F8F5-4F45-8B15-D024A6296789"), 100)
    ''' <summary>
    ''' PersonalTitle (69) and Prefix (75) are different numbers under 176DC63C, and JobTitle (6) is
    ''' a third. None of them is one of the JobInfo Title keys.
    ''' </summary>
    Public Shared Contact_PersonalTitle As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 69)
    Public Shared Contact_PhoneNumbersCanonical As New PROPERTYKEY(New Guid("D042D2A1-927E-40B5-A503-6EDBD42A517E"), 100)
    Public Shared Contact_Prefix As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 75)
    ''' <summary>
    ''' The Primary address parts follow the single-value layout, each with its own GUID and 100.
    ''' There are no numbered Primary slots under A7B6F596, whose blocks cover only Home, Business
    ''' and Other.
    ''' </summary>
    Public Shared Contact_PrimaryAddressCity As New PROPERTYKEY(New Guid("C8EA94F0-A9E3-4969-A94B-9C62A95324E0"), 100)
    Public Shared Contact_PrimaryAddressCountry As New PROPERTYKEY(New Guid("E53D799D-0F3F-466E-B2FF-74634A3CB7A4"), 100)
    Public Shared Contact_PrimaryAddressPostalCode As New PROPERTYKEY(New Guid("18BBD425-ECFD-46EF-B612-7B4A6034EDA0"), 100)
    Public Shared Contact_PrimaryAddressPostOfficeBox As New PROPERTYKEY(New Guid("DE5EF3C7-46E1-484E-9999-62C5308394C1"), 100)
    Public Shared Contact_PrimaryAddressState As New PROPERTYKEY(New Guid("F1176DFE-7138-4640-8B4C-AE375DC70A6D"), 100)
    Public Shared Contact_PrimaryAddressStreet As New PROPERTYKEY(New Guid("63C25B20-96BE-488F-8788-C09C407AD812"), 100)
    ''' <summary>
    ''' PrimaryEmailAddress (176DC63C, 48) directly follows Birthday 47 in that GUID's numbering.
    ''' Identity_PrimaryEmailAddress (FCC16823, 100) is a separate key.
    ''' </summary>
    Public Shared Contact_PrimaryEmailAddress As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 48)
    Public Shared Contact_PrimaryTelephone As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 25)
    Public Shared Contact_Profession As New PROPERTYKEY(New Guid("7268AF55-1CE4-4F6E-A41F-B6E4EF10E4A9"), 100)
    Public Shared Contact_SpouseName As New PROPERTYKEY(New Guid("9D2408B6-3167-422B-82B0-F583B7A7CFE3"), 100)
    Public Shared Contact_Suffix As New PROPERTYKEY(New Guid("176DC63C-2688-4E89-8143-A347800F25E9"), 73)
    Public Shared Contact_TelexNumber As New PROPERTYKEY(New Guid("C554493C-C1F7-40C1-A76C-EF8C0614003E"), 100)
    Public Shared Contact_TTYTDDTelephone As New PROPERTYKEY(New Guid("AAF16BAC-2B55-45E6-9F6D-415EB94910DF"), 100)
    ''' <summary>
    ''' The first web page key is under E3E0584C with 18, while Webpage2 and Webpage3 are under
    ''' 00F63DD8 with 124 and 125, so the numbered pages do not follow on from this one. Visual
    ''' Basic identifiers ignore case, so a new member spelled Contact_Webpage would clash with
    ''' Contact_WebPage.
    ''' </summary>
    Public Shared Contact_WebPage As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 18)
    ''' <summary>
    ''' Webpage2 and Webpage3 take 124 and 125 under 00F63DD8, just after JobInfo3CompanyAddress at
    ''' 123.
    ''' </summary>
    Public Shared Contact_Webpage2 As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 124)
    Public Shared Contact_Webpage3 As New PROPERTYKEY(New Guid("00F63DD8-22BD-4A5D-BA34-5CB0B9BDCB03"), 125)

    ''' <summary>
    ''' The unprefixed entries that start here mix every layout in the file: private GUIDs with 100,
    ''' shared GUIDs with small numbers, and a few large numbers. Read each entry on its own rather
    ''' than inferring it from a neighbour.
    ''' </summary>
    Public Shared AcquisitionID As New PROPERTYKEY(New Guid("65A98875-3C80-40AB-ABBC-EFDAF77DBEE2"), 100)
    Public Shared ApplicationDefinedProperties As New PROPERTYKEY(New Guid("CDBFC167-337E-41D8-AF7C-8C09205429C7"), 100)
    ''' <summary>
    ''' F29F85E0 carries Title 2, Subject 3, Author 4, Keywords 5, Comment 6, Document_Template
    ''' 7, Document_LastAuthor 8, Document_RevisionNumber 9, Document_TotalEditingTime 10,
    ''' Document_DatePrinted 11, Document_DateCreated 12, Document_DateSaved 13,
    ''' Document_PageCount 14, Document_WordCount 15, Document_CharacterCount 16, Thumbnail 17,
    ''' ApplicationName 18, Document_Security 19, HighKeywords 24, LowKeywords 25,
    ''' MediumKeywords 26 and ThumbnailStream 27.
    ''' </summary>
    Public Shared ApplicationName As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 18)
    ''' <summary>
    ''' ZoneIdentifier, LastWriterPackageFamilyName and AppZoneIdentifier share 502CFEAB with
    ''' 100, 101 and 102.
    ''' </summary>
    Public Shared AppZoneIdentifier As New PROPERTYKEY(New Guid("502CFEAB-47EB-459C-B960-E6D8728F7701"), 102)
    ''' <summary>
    ''' Author (F29F85E0, 4), Document_LastAuthor (F29F85E0, 8) and ItemAuthors (D0A04F0A, 100) are
    ''' three keys. Under F29F85E0, 20 to 23 are the only unused numbers between 2 and 27.
    ''' </summary>
    Public Shared Author As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 4)
    ''' <summary>
    ''' FCEFF153 carries many unrelated-looking names: FileOfflineAvailabilityStatus 100,
    ''' FolderKind 101, SyncTransferStatus 103, TransferPosition 104, TransferSize 105,
    ''' TransferOrder 106, LastSyncError 107, StorageProviderId 108, StorageProviderError 109,
    ''' StorageProviderStatus 110, StorageProviderShareStatuses 111,
    ''' StorageProviderFileRemoteUri 112, these two cached-file keys at 113 and 114,
    ''' RemoteConflictingFile 115, StorageProviderSharingStatus 117, LastSyncWarning 128,
    ''' ContentUri 131 and ContentId 132.
    ''' </summary>
    Public Shared CachedFileUpdaterContentIdForConflictResolution As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 114)
    ''' <summary>
    ''' ForStream at 113 comes before ForConflictResolution at 114 numerically, though it is listed
    ''' after it. The listing is by name, so file order says nothing about number order.
    ''' </summary>
    Public Shared CachedFileUpdaterContentIdForStream As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 113)
    ''' <summary>
    ''' Capacity (9B174B35, 3) and Devices_StorageCapacity (49CD1F76, 12) are separate keys.
    ''' </summary>
    Public Shared Capacity As New PROPERTYKEY(New Guid("9B174B35-40FF-11D2-A27E-00C04FC30871"), 3)
    ''' <summary>
    ''' D5CDD502 carries Category 2, Document_PresentationFormat 3, Document_ByteCount 4,
    ''' Document_LineCount 5, Document_ParagraphCount 6, Document_SlideCount 7,
    ''' Document_NoteCount 8, Document_HiddenSlideCount 9, Document_MultimediaClipCount 10,
    ''' Document_Manager 14, Company 15, ContentType 26, ContentStatus 27, Language 28 and
    ''' Document_Version 29.
    ''' </summary>
    Public Shared Category As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 2)
    ''' <summary>
    ''' Comment is 6 under F29F85E0. Sync_Comments (7BD5533E, 13) is another key with a similar
    ''' name.
    ''' </summary>
    Public Shared Comment As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 6)
    ''' <summary>
    ''' Company (D5CDD502, 15) is separate from Contact_JobInfo1CompanyName (00F63DD8, 102) and from
    ''' its Job2 and Job3 counterparts at 108 and 115.
    ''' </summary>
    Public Shared Company As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 15)
    ''' <summary>
    ''' 28636AA6 carries FindData 0, DescriptionID 2, ComputerName 5, NamespaceCLSID 6,
    ''' ItemPathDisplayNarrow 8, PerceivedType 9, ItemType 11, FileCount 12, TotalFileSize 14,
    ''' ParsingName 24, SFGAOFlags 25, ContainedItems 29, ParsingPath 30, IsSendToTarget 33 and
    ''' ItemSubType 37.
    ''' </summary>
    Public Shared ComputerName As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 5)
    Public Shared ContainedItems As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 29)
    Public Shared ContentId As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 132)
    Public Shared ContentStatus As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 27)
    ''' <summary>
    ''' ContentType (D5CDD502, 26) and MIMEType (0B63E350, 5) are different keys.
    ''' </summary>
    Public Shared ContentType As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 26)
    ''' <summary>
    ''' ContentUri 131 and ContentId 132 are the highest numbers this table uses under FCEFF153,
    ''' after LastSyncWarning at 128.
    ''' </summary>
    Public Shared ContentUri As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 131)
    Public Shared Copyright As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 11)
    ''' <summary>
    ''' CreatorAppId and CreatorOpenWithUIOptions share C2EA046E with 2 and 3, and no other entry
    ''' uses that GUID.
    ''' </summary>
    Public Shared CreatorAppId As New PROPERTYKEY(New Guid("C2EA046E-033C-4E91-BD5B-D4942F6BBE49"), 2)
    Public Shared CreatorOpenWithUIOptions As New PROPERTYKEY(New Guid("C2EA046E-033C-4E91-BD5B-D4942F6BBE49"), 3)
    Public Shared DataObjectFormat As New PROPERTYKEY(New Guid("1E81A3F8-A30F-4247-B9EE-1D0368A9425C"), 2)
    ''' <summary>
    ''' B725F130 carries ItemFolderNameDisplay 2, ItemTypeText 4, ItemNameDisplay 10, Size 12,
    ''' FileAttributes 13, DateModified 14, DateCreated 15, DateAccessed 16, FileAllocationSize
    ''' 18, Search_Contents 19, FileFRN 21, ItemNameSortOverride 23,
    ''' ItemNameDisplayWithoutExtension 24 and FolderNameDisplay 25.
    ''' </summary>
    Public Shared DateAccessed As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 16)
    ''' <summary>
    ''' DateAcquired, DateArchived and DateCompleted each take their own GUID with 100. DateCreated,
    ''' DateModified and DateAccessed instead share B725F130, and DateImported sits under 14B81DA1.
    ''' </summary>
    Public Shared DateAcquired As New PROPERTYKEY(New Guid("2CBAA8F5-D81F-47CA-B17A-F8D822300131"), 100)
    Public Shared DateArchived As New PROPERTYKEY(New Guid("43F8D7B7-A444-4F87-9383-52271C9B915C"), 100)
    Public Shared DateCompleted As New PROPERTYKEY(New Guid("72FAB781-ACDA-43E5-B155-B2434F85E678"), 100)
    ''' <summary>
    ''' DateCreated (B725F130, 15) and Document_DateCreated (F29F85E0, 12) are different keys. The
    ''' same number also names different keys under the two GUIDs: 14 is DateModified under B725F130
    ''' but Document_PageCount under F29F85E0.
    ''' </summary>
    Public Shared DateCreated As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 15)
    ''' <summary>
    ''' 14B81DA1 is shared with SoftwareUsed, Image_ColorSpace, Image_Compression and many
    ''' Photo_ keys. Its numbers are large and far apart, so none can be guessed from a
    ''' neighbour, and each has to be copied exactly.
    ''' </summary>
    Public Shared DateImported As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 18258)
    Public Shared DateModified As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 14)
    ''' <summary>
    ''' 5D76B67F carries IsPinnedToNameSpaceTree 2, IsDefaultSaveLocation 3, IsSearchOnlyItem 4,
    ''' IsDefaultNonOwnerSaveLocation 5, OwnerSID 6, IsLocationSupported 8 and
    ''' DefaultSaveLocationDisplay 10.
    ''' </summary>
    Public Shared DefaultSaveLocationDisplay As New PROPERTYKEY(New Guid("5D76B67F-9B3D-44BB-B6AE-25DA4F638A67"), 10)
    ''' <summary>
    ''' DueDate, EndDate and StartDate each have their own GUID with 100, so no shared GUID ties a
    ''' start to its end.
    ''' </summary>
    Public Shared DueDate As New PROPERTYKEY(New Guid("3F8472B5-E0AF-4DB2-8071-C53FE76AE7CE"), 100)
    Public Shared EndDate As New PROPERTYKEY(New Guid("C75FAA05-96FD-49E7-9CB4-9F601082D553"), 100)
    Public Shared ExpandoProperties As New PROPERTYKEY(New Guid("6FA20DE6-D11C-4D9D-A154-64317628C12D"), 100)
    Public Shared FileAllocationSize As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 18)
    Public Shared FileAttributes As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 13)
    Public Shared FileCount As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 12)
    ''' <summary>
    ''' Under 0CEF7D53 the table uses FileDescription 3, FileVersion 4, InternalName 5,
    ''' OriginalFileName 6, Software_ProductName 7 and Trademarks 9, leaving 8 unused. InternalName
    ''' and Software_ProductName are listed far below, so they are easy to miss when choosing a
    ''' number.
    ''' </summary>
    Public Shared FileDescription As New PROPERTYKEY(New Guid("0CEF7D53-FA64-11D1-A203-0000F81FEDEE"), 3)
    Public Shared FileExtension As New PROPERTYKEY(New Guid("E4F10A3C-49E6-405D-8288-A23BD4EEAA6C"), 100)
    Public Shared FileFRN As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 21)
    ''' <summary>
    ''' FileName (41CF5AE0, 100), OriginalFileName (0CEF7D53, 6), ItemName (6B8DA074, 100) and
    ''' ItemNameDisplay (B725F130, 10) are four separate keys.
    ''' </summary>
    Public Shared FileName As New PROPERTYKEY(New Guid("41CF5AE0-F75A-4806-BD87-59C7D9248EB9"), 100)
    ''' <summary>
    ''' FileOfflineAvailabilityStatus (FCEFF153, 100), OfflineAvailability (A94688B6, 100) and
    ''' OfflineStatus (6D24888F, 100) are three keys.
    ''' </summary>
    Public Shared FileOfflineAvailabilityStatus As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 100)
    ''' <summary>
    ''' This GUID ends its first group in 34, whereas the volume keys use 35. A one-digit change
    ''' moves FileOwner into the volume set without any error.
    ''' </summary>
    Public Shared FileOwner As New PROPERTYKEY(New Guid("9B174B34-40FF-11D2-A27E-00C04FC30871"), 4)
    ''' <summary>
    ''' B2F9B9D6 carries FilePlaceholderStatus 2, StorageProviderFileIdentifier 3,
    ''' StorageProviderFileVersion 4, StorageProviderFileChecksum 5,
    ''' StorageProviderFileVersionWaterline 6, StorageProviderCallerVersionInformation 7 and
    ''' StorageProviderFileFlags 8.
    ''' </summary>
    Public Shared FilePlaceholderStatus As New PROPERTYKEY(New Guid("B2F9B9D6-FEC4-4DD5-94D7-8957488C807B"), 2)
    ''' <summary>
    ''' FileVersion (0CEF7D53, 4) and Document_Version (D5CDD502, 29) are separate keys.
    ''' </summary>
    Public Shared FileVersion As New PROPERTYKEY(New Guid("0CEF7D53-FA64-11D1-A203-0000F81FEDEE"), 4)
    ''' <summary>
    ''' FindData takes 0, the lowest number under 28636AA6. The next number used there is
    ''' DescriptionID at 2.
    ''' </summary>
    Public Shared FindData As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 0)
    ''' <summary>
    ''' FlagColor and FlagColorText each have a private GUID with 100. IsFlagged (5DA84765) and
    ''' IsFlaggedComplete (A6F360D2) are further separate keys.
    ''' </summary>
    Public Shared FlagColor As New PROPERTYKEY(New Guid("67DF94DE-0CA7-4D6F-B792-053A3E4F03CF"), 100)
    Public Shared FlagColorText As New PROPERTYKEY(New Guid("45EAE747-8E2A-40AE-8CBF-CA52ABA6152A"), 100)
    ''' <summary>
    ''' The Text companion keys (FlagStatusText, FlagColorText, ImportanceText, PriorityText,
    ''' RatingText, SensitivityText and the Photo_ Text keys) each have their own GUID with 100.
    ''' None shares a GUID with the value key it is named after.
    ''' </summary>
    Public Shared FlagStatus As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 12)
    Public Shared FlagStatusText As New PROPERTYKEY(New Guid("DC54FD2E-189D-4871-AA01-08C2F57A4ABC"), 100)
    ''' <summary>
    ''' Under FCEFF153, the numbers unused between 100 and 132 are 102, 116, 118 to 127, 129 and
    ''' 130.
    ''' </summary>
    Public Shared FolderKind As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 101)
    Public Shared FolderNameDisplay As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 25)
    ''' <summary>
    ''' FreeSpace (9B174B35, 2) and PercentFull (9B174B35, 5) are separate from
    ''' Devices_StorageFreeSpace (49CD1F76, 13) and Devices_StorageFreeSpacePercent (49CD1F76, 14).
    ''' </summary>
    Public Shared FreeSpace As New PROPERTYKEY(New Guid("9B174B35-40FF-11D2-A27E-00C04FC30871"), 2)
    ''' <summary>
    ''' FullText and Kind share 1E3EE840 with 6 and 3, while KindText has its own GUID.
    ''' </summary>
    Public Shared FullText As New PROPERTYKEY(New Guid("1E3EE840-BC2B-476C-8237-2ACD1A839B22"), 6)
    ''' <summary>
    ''' HighKeywords 24, LowKeywords 25 and MediumKeywords 26 are numbered in name order, not High,
    ''' Medium, Low. Keywords at 5 is a fourth key.
    ''' </summary>
    Public Shared HighKeywords As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 24)
    ''' <summary>
    ''' Identity, Identity_KeyProviderName and Identity_KeyProviderContext share A26F4AFC with
    ''' 100, 16 and 17. The other Identity_ keys each have their own GUID with 100.
    ''' </summary>
    Public Shared Identity As New PROPERTYKEY(New Guid("A26F4AFC-7346-4299-BE47-EB1AE613139F"), 100)
    Public Shared Identity_Blob As New PROPERTYKEY(New Guid("8C3B93A4-BAED-1A83-9A32-102EE313F6EB"), 100)
    Public Shared Identity_DisplayName As New PROPERTYKEY(New Guid("7D683FC9-D155-45A8-BB1F-89D19BCB792F"), 100)
    Public Shared Identity_InternetSid As New PROPERTYKEY(New Guid("6D6D5D49-265D-4688-9F4E-1FDD33E7CC83"), 100)
    Public Shared Identity_IsMeIdentity As New PROPERTYKEY(New Guid("A4108708-09DF-4377-9DFC-6D99986D5A67"), 100)
    Public Shared Identity_KeyProviderContext As New PROPERTYKEY(New Guid("A26F4AFC-7346-4299-BE47-EB1AE613139F"), 17)
    Public Shared Identity_KeyProviderName As New PROPERTYKEY(New Guid("A26F4AFC-7346-4299-BE47-EB1AE613139F"), 16)
    Public Shared Identity_LogonStatusString As New PROPERTYKEY(New Guid("F18DEDF3-337F-42C0-9E03-CEE08708A8C3"), 100)
    Public Shared Identity_PrimaryEmailAddress As New PROPERTYKEY(New Guid("FCC16823-BAED-4F24-9B32-A0982117F7FA"), 100)
    Public Shared Identity_PrimarySid As New PROPERTYKEY(New Guid("2B1B801E-C0C1-4987-9EC5-72FA89814787"), 100)
    Public Shared Identity_ProviderData As New PROPERTYKEY(New Guid("A8A74B92-361B-4E9A-B722-7C4A7330A312"), 100)
    Public Shared Identity_ProviderID As New PROPERTYKEY(New Guid("74A7DE49-FA11-4D3D-A006-DB7E08675916"), 100)
    Public Shared Identity_QualifiedUserName As New PROPERTYKEY(New Guid("DA520E51-F4E9-4739-AC82-02E0A95C9030"), 100)
    Public Shared Identity_UniqueID As New PROPERTYKEY(New Guid("E55FC3B0-2B60-4220-918E-B21E8BF16016"), 100)
    Public Shared Identity_UserName As New PROPERTYKEY(New Guid("C4322503-78CA-49C6-9ACC-A68E2AFD7B6B"), 100)
    Public Shared IdentityProvider_Name As New PROPERTYKEY(New Guid("B96EFF7B-35CA-4A35-8607-29E3A54C46EA"), 100)
    Public Shared IdentityProvider_Picture As New PROPERTYKEY(New Guid("2425166F-5642-4864-992F-98FD98F294C3"), 100)
    Public Shared ImageParsingName As New PROPERTYKEY(New Guid("D7750EE0-C6A4-48EC-B53E-B87B52E6D073"), 100)
    ''' <summary>
    ''' Importance (E3E0584C, 11) and Priority (9C1FCF74, 5) are separate keys. ImportanceText and
    ''' PriorityText are separate too, each with its own GUID and 100.
    ''' </summary>
    Public Shared Importance As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 11)
    Public Shared ImportanceText As New PROPERTYKEY(New Guid("A3B29791-7713-4E1D-BB40-17DB85F01831"), 100)
    Public Shared IsAttachment As New PROPERTYKEY(New Guid("F23F425C-71A1-4FA8-922F-678EA4A60408"), 100)
    ''' <summary>
    ''' Under 5D76B67F the table leaves 7 and 9 unused between 2 and 10.
    ''' </summary>
    Public Shared IsDefaultNonOwnerSaveLocation As New PROPERTYKEY(New Guid("5D76B67F-9B3D-44BB-B6AE-25DA4F638A67"), 5)
    Public Shared IsDefaultSaveLocation As New PROPERTYKEY(New Guid("5D76B67F-9B3D-44BB-B6AE-25DA4F638A67"), 3)
    Public Shared IsDeleted As New PROPERTYKEY(New Guid("5CDA5FC8-33EE-4FF3-9094-AE7BD8868C4D"), 100)
    ''' <summary>
    ''' IsEncrypted is under 90E5E14E with 10, not 100, even though no other entry shares that GUID.
    ''' </summary>
    Public Shared IsEncrypted As New PROPERTYKEY(New Guid("90E5E14E-648B-4826-B2AA-ACAF790E3513"), 10)
    Public Shared IsFlagged As New PROPERTYKEY(New Guid("5DA84765-E3FF-4278-86B0-A27967FBDD03"), 100)
    Public Shared IsFlaggedComplete As New PROPERTYKEY(New Guid("A6F360D2-55F9-48DE-B909-620E090A647C"), 100)
    Public Shared IsIncomplete As New PROPERTYKEY(New Guid("346C8BD1-2E6A-4C45-89A4-61B78E8E700F"), 100)
    Public Shared IsLocationSupported As New PROPERTYKEY(New Guid("5D76B67F-9B3D-44BB-B6AE-25DA4F638A67"), 8)
    Public Shared IsPinnedToNameSpaceTree As New PROPERTYKEY(New Guid("5D76B67F-9B3D-44BB-B6AE-25DA4F638A67"), 2)
    ''' <summary>
    ''' IsRead (E3E0584C, 10) and IsDeleted (5CDA5FC8, 100) follow different layouts despite their
    ''' similar names.
    ''' </summary>
    Public Shared IsRead As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 10)
    Public Shared IsSearchOnlyItem As New PROPERTYKEY(New Guid("5D76B67F-9B3D-44BB-B6AE-25DA4F638A67"), 4)
    Public Shared IsSendToTarget As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 33)
    Public Shared IsShared As New PROPERTYKEY(New Guid("EF884C5B-2BFE-41BB-AAE5-76EEDF4F9902"), 100)
    Public Shared ItemAuthors As New PROPERTYKEY(New Guid("D0A04F0A-462A-48A4-BB2F-3706E88DBD7D"), 100)
    Public Shared ItemClassType As New PROPERTYKEY(New Guid("048658AD-2DB8-41A4-BBB6-AC1EF1207EB1"), 100)
    Public Shared ItemDate As New PROPERTYKEY(New Guid("F7DB74B4-4287-4103-AFBA-F1B13DCD75CF"), 100)
    ''' <summary>
    ''' Four similar names map to four keys in three GUIDs: ItemFolderNameDisplay (B725F130, 2),
    ''' FolderNameDisplay (B725F130, 25), ItemFolderPathDisplay (E3E0584C, 6) and
    ''' ItemFolderPathDisplayNarrow (its own GUID, 100).
    ''' </summary>
    Public Shared ItemFolderNameDisplay As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 2)
    Public Shared ItemFolderPathDisplay As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 6)
    Public Shared ItemFolderPathDisplayNarrow As New PROPERTYKEY(New Guid("DABD30ED-0043-4789-A7F8-D013A4736622"), 100)
    ''' <summary>
    ''' ItemName (6B8DA074, 100), ItemNameDisplay (B725F130, 10), ItemNameDisplayWithoutExtension
    ''' (B725F130, 24), ItemNamePrefix (D7313FF1, 100) and ItemNameSortOverride (B725F130, 23) are
    ''' five keys spread over three GUIDs.
    ''' </summary>
    Public Shared ItemName As New PROPERTYKEY(New Guid("6B8DA074-3B5C-43BC-886F-0A2CDCE00B6F"), 100)
    Public Shared ItemNameDisplay As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 10)
    Public Shared ItemNameDisplayWithoutExtension As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 24)
    Public Shared ItemNamePrefix As New PROPERTYKEY(New Guid("D7313FF1-A77A-401C-8C99-3DBDD68ADD36"), 100)
    Public Shared ItemNameSortOverride As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 23)
    ''' <summary>
    ''' ItemParticipants (D4D0AA16, 100) and Message_Participants (1A9BA605, 2) are separate keys.
    ''' </summary>
    Public Shared ItemParticipants As New PROPERTYKEY(New Guid("D4D0AA16-9948-41A4-AA85-D97FF9646993"), 100)
    ''' <summary>
    ''' ItemPathDisplay (E3E0584C, 7) and ItemPathDisplayNarrow (28636AA6, 8) differ in both
    ''' GUID and number.
    ''' </summary>
    Public Shared ItemPathDisplay As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 7)
    Public Shared ItemPathDisplayNarrow As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 8)
    Public Shared ItemSubType As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 37)
    ''' <summary>
    ''' ItemType (28636AA6, 11), ItemSubType (28636AA6, 37) and ItemTypeText (B725F130, 4) are three
    ''' keys over two GUIDs. Kind and KindText are two more.
    ''' </summary>
    Public Shared ItemType As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 11)
    Public Shared ItemTypeText As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 4)
    ''' <summary>
    ''' 49691C90 carries Search_Rank 3, Search_HitCount 4, Search_EntryID 5, ItemUrl 9 and
    ''' Search_QueryPropertyHits 21.
    ''' </summary>
    Public Shared ItemUrl As New PROPERTYKEY(New Guid("49691C90-7E17-101A-A91C-08002B2ECDA9"), 9)
    Public Shared Keywords As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 5)
    Public Shared Kind As New PROPERTYKEY(New Guid("1E3EE840-BC2B-476C-8237-2ACD1A839B22"), 3)
    Public Shared KindText As New PROPERTYKEY(New Guid("F04BEF95-C585-4197-A2B7-DF46FDC9EE6D"), 100)
    Public Shared Language As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 28)
    ''' <summary>
    ''' LastSyncError 107 and LastSyncWarning 128 share FCEFF153 but are 21 apart. The Sync_ keys
    ''' under 7BD5533E and CE50C159 are unrelated to both.
    ''' </summary>
    Public Shared LastSyncError As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 107)
    Public Shared LastSyncWarning As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 128)
    ''' <summary>
    ''' LastWriterPackageFamilyName (502CFEAB, 101) and SourcePackageFamilyName (FFAE9DB7, 100) are
    ''' separate keys.
    ''' </summary>
    Public Shared LastWriterPackageFamilyName As New PROPERTYKEY(New Guid("502CFEAB-47EB-459C-B960-E6D8728F7701"), 101)
    Public Shared LowKeywords As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 25)
    Public Shared MediumKeywords As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 26)
    Public Shared MileageInformation As New PROPERTYKEY(New Guid("FDF84370-031A-4ADD-9E91-0D775F1C6605"), 100)
    ''' <summary>
    ''' MIMEType shares 0B63E350 with Search_GatherTime (8). The other Search_ index keys use
    ''' 0B63E343, which differs only in the last two digits of the first group.
    ''' </summary>
    Public Shared MIMEType As New PROPERTYKEY(New Guid("0B63E350-9CCC-11D0-BCDB-00805FCCCE04"), 5)
    Public Shared Null As New PROPERTYKEY(New Guid("00000000-0000-0000-0000-000000000000"), 0)
    Public Shared OfflineAvailability As New PROPERTYKEY(New Guid("A94688B6-7D9F-4570-A648-E3DFC0AB2B3F"), 100)
    Public Shared OfflineStatus As New PROPERTYKEY(New Guid("6D24888F-4718-4BDA-AFED-EA0FB4386CD8"), 100)
    Public Shared OriginalFileName As New PROPERTYKEY(New Guid("0CEF7D53-FA64-11D1-A203-0000F81FEDEE"), 6)
    ''' <summary>
    ''' OwnerSID (5D76B67F, 6) and FileOwner (9B174B34, 4) are separate keys under different GUIDs.
    ''' </summary>
    Public Shared OwnerSID As New PROPERTYKEY(New Guid("5D76B67F-9B3D-44BB-B6AE-25DA4F638A67"), 6)
    ''' <summary>
    ''' Of ParentalRating (64440492, 21), ParentalRatingReason (10984E0A, 100) and
    ''' ParentalRatingsOrganization (A7FE0840, 100), only the first uses the shared 64440492 GUID.
    ''' </summary>
    Public Shared ParentalRating As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 21)
    Public Shared ParentalRatingReason As New PROPERTYKEY(New Guid("10984E0A-F9F2-4321-B7EF-BAF195AF4319"), 100)
    Public Shared ParentalRatingsOrganization As New PROPERTYKEY(New Guid("A7FE0840-1344-46F0-8D37-52ED712A4BF9"), 100)
    ''' <summary>
    ''' ParsingBindContext (DFB9A04D, 100), ParsingName (28636AA6, 24), ParsingPath (28636AA6, 30)
    ''' and ImageParsingName (D7750EE0, 100) are four keys.
    ''' </summary>
    Public Shared ParsingBindContext As New PROPERTYKEY(New Guid("DFB9A04D-362F-4CA3-B30B-0254B17B5B84"), 100)
    Public Shared ParsingName As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 24)
    Public Shared ParsingPath As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 30)
    Public Shared PerceivedType As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 9)
    Public Shared PercentFull As New PROPERTYKEY(New Guid("9B174B35-40FF-11D2-A27E-00C04FC30871"), 5)
    Public Shared Priority As New PROPERTYKEY(New Guid("9C1FCF74-2D97-41BA-B4AE-CB2E3661A6E4"), 5)
    Public Shared PriorityText As New PROPERTYKEY(New Guid("D98BE98B-B86B-4095-BF52-9D23B2E0A752"), 100)
    Public Shared Project As New PROPERTYKEY(New Guid("39A7F922-477C-48DE-8BC8-B28441E342E3"), 100)
    Public Shared ProviderItemID As New PROPERTYKEY(New Guid("F21D9941-81F0-471A-ADEE-4E74B49217ED"), 100)
    ''' <summary>
    ''' Rating (64440492, 9), ShareUserRating (64440492, 12), ParentalRating (64440492, 21) and
    ''' Media_ProviderRating (64440492, 39) share a GUID with different numbers. RatingText and
    ''' SimpleRating each have their own GUID with 100.
    ''' </summary>
    Public Shared Rating As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 9)
    Public Shared RatingText As New PROPERTYKEY(New Guid("90197CA7-FD8F-4E8C-9DA3-B57E1E609295"), 100)
    Public Shared RemoteConflictingFile As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 115)
    ''' <summary>
    ''' The three Security_ keys each have their own GUID, yet none uses 100: they take 32, 34 and
    ''' 25.
    ''' </summary>
    Public Shared Security_AllowedEnterpriseDataProtectionIdentities As New PROPERTYKEY(New Guid("38D43380-D418-4830-84D5-46935A81C5C6"), 32)
    Public Shared Security_EncryptionOwners As New PROPERTYKEY(New Guid("5F5AFF6A-37E5-4780-97EA-80C7565CF535"), 34)
    Public Shared Security_EncryptionOwnersDisplay As New PROPERTYKEY(New Guid("DE621B8F-E125-43A3-A32D-5665446D632A"), 25)
    ''' <summary>
    ''' Sensitivity and SensitivityText are unrelated to
    ''' Devices_AudioDevice_Microphone_SensitivityInDbfs and its companion under 8943B373.
    ''' </summary>
    Public Shared Sensitivity As New PROPERTYKEY(New Guid("F8D3F6AC-4874-42CB-BE59-AB454B30716A"), 100)
    Public Shared SensitivityText As New PROPERTYKEY(New Guid("D0C7F054-3F72-4725-8527-129A577CB269"), 100)
    Public Shared SFGAOFlags As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 25)
    ''' <summary>
    ''' The three sharing keys share EF884C5B and step by 100: IsShared 100, SharedWith 200 and
    ''' SharingStatus 300.
    ''' </summary>
    Public Shared SharedWith As New PROPERTYKEY(New Guid("EF884C5B-2BFE-41BB-AAE5-76EEDF4F9902"), 200)
    ''' <summary>
    ''' ShareUserRating (64440492, 12) is unrelated to IsShared, SharedWith and SharingStatus under
    ''' EF884C5B, despite the name.
    ''' </summary>
    Public Shared ShareUserRating As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 12)
    Public Shared SharingStatus As New PROPERTYKEY(New Guid("EF884C5B-2BFE-41BB-AAE5-76EEDF4F9902"), 300)
    ''' <summary>
    ''' Shell_OmitFromView is the only entry under DE35258C.
    ''' </summary>
    Public Shared Shell_OmitFromView As New PROPERTYKEY(New Guid("DE35258C-C695-4CBC-B982-38B0AD24CED0"), 2)
    Public Shared SimpleRating As New PROPERTYKEY(New Guid("A09F084E-AD41-489F-8076-AA5BE3082BCA"), 100)
    ''' <summary>
    ''' Size (B725F130, 12), TotalFileSize (28636AA6, 14), FileAllocationSize (B725F130, 18) and
    ''' Document_ByteCount (D5CDD502, 4) are four separate keys.
    ''' </summary>
    Public Shared Size As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 12)
    ''' <summary>
    ''' SoftwareUsed takes 305 under 14B81DA1, the GUID of the Photo_ value keys.
    ''' Software_ProductName (0CEF7D53, 7) and Software_DateLastUsed (841E4F90, 16) do not share it.
    ''' </summary>
    Public Shared SoftwareUsed As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 305)
    Public Shared SourceItem As New PROPERTYKEY(New Guid("668CDFA5-7A1B-4323-AE4B-E527393A1D81"), 100)
    Public Shared SourcePackageFamilyName As New PROPERTYKEY(New Guid("FFAE9DB7-1C8D-43FF-818C-84403AA3732D"), 100)
    Public Shared StartDate As New PROPERTYKEY(New Guid("48FD6EC8-8A12-4CDF-A03E-4EC5A511EDDE"), 100)
    ''' <summary>
    ''' Status, Devices_Status, Link_Status, Sync_Status and GPS_Status are five unrelated keys
    ''' with different GUIDs. Pick by the full name.
    ''' </summary>
    Public Shared Status As New PROPERTYKEY(New Guid("000214A1-0000-0000-C000-000000000046"), 9)
    ''' <summary>
    ''' The StorageProvider keys split over two GUIDs. B2F9B9D6 holds FileIdentifier, FileVersion,
    ''' FileChecksum, FileVersionWaterline, CallerVersionInformation and FileFlags. FCEFF153 holds
    ''' Id, Error, Status, ShareStatuses, FileRemoteUri and SharingStatus. The prefix alone does not
    ''' pick the GUID.
    ''' </summary>
    Public Shared StorageProviderCallerVersionInformation As New PROPERTYKEY(New Guid("B2F9B9D6-FEC4-4DD5-94D7-8957488C807B"), 7)
    Public Shared StorageProviderError As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 109)
    Public Shared StorageProviderFileChecksum As New PROPERTYKEY(New Guid("B2F9B9D6-FEC4-4DD5-94D7-8957488C807B"), 5)
    Public Shared StorageProviderFileFlags As New PROPERTYKEY(New Guid("B2F9B9D6-FEC4-4DD5-94D7-8957488C807B"), 8)
    Public Shared StorageProviderFileIdentifier As New PROPERTYKEY(New Guid("B2F9B9D6-FEC4-4DD5-94D7-8957488C807B"), 3)
    ''' <summary>
    ''' StorageProviderFileRemoteUri starts like the File keys of B2F9B9D6 but sits under FCEFF153
    ''' with 112.
    ''' </summary>
    Public Shared StorageProviderFileRemoteUri As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 112)
    Public Shared StorageProviderFileVersion As New PROPERTYKEY(New Guid("B2F9B9D6-FEC4-4DD5-94D7-8957488C807B"), 4)
    Public Shared StorageProviderFileVersionWaterline As New PROPERTYKEY(New Guid("B2F9B9D6-FEC4-4DD5-94D7-8957488C807B"), 6)
    Public Shared StorageProviderId As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 108)
    ''' <summary>
    ''' StorageProviderShareStatuses 111 and StorageProviderSharingStatus 117 are different keys,
    ''' and SharingStatus (EF884C5B, 300) is a third.
    ''' </summary>
    Public Shared StorageProviderShareStatuses As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 111)
    Public Shared StorageProviderSharingStatus As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 117)
    Public Shared StorageProviderStatus As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 110)
    Public Shared Subject As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 3)
    Public Shared SyncTransferStatus As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 103)
    ''' <summary>
    ''' Thumbnail (F29F85E0, 17), ThumbnailStream (F29F85E0, 27) and ThumbnailCacheId (446D16B1,
    ''' 100) are three keys. The four Media_Thumbnail keys under 64440492 are four more.
    ''' </summary>
    Public Shared Thumbnail As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 17)
    ''' <summary>
    ''' ThumbnailCacheId and VolumeId share 446D16B1 with 100 and 104.
    ''' </summary>
    Public Shared ThumbnailCacheId As New PROPERTYKEY(New Guid("446D16B1-8DAD-4870-A748-402EA43D788C"), 100)
    Public Shared ThumbnailStream As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 27)
    ''' <summary>
    ''' Title (F29F85E0, 2) is separate from TitleSortOverride, Music_AlbumTitle, Contact_JobTitle,
    ''' Contact_PersonalTitle, Message_ToDoTitle and Devices_PlaybackTitle.
    ''' </summary>
    Public Shared Title As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 2)
    ''' <summary>
    ''' This key has its own GUID but uses 300, not 100.
    ''' </summary>
    Public Shared TitleSortOverride As New PROPERTYKEY(New Guid("F0F7984D-222E-4AD2-82AB-1DD8EA40E57E"), 300)
    Public Shared TotalFileSize As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 14)
    Public Shared Trademarks As New PROPERTYKEY(New Guid("0CEF7D53-FA64-11D1-A203-0000F81FEDEE"), 9)
    ''' <summary>
    ''' TransferOrder 106, TransferPosition 104 and TransferSize 105 are listed by name. In number
    ''' order they run Position, Size, Order.
    ''' </summary>
    Public Shared TransferOrder As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 106)
    Public Shared TransferPosition As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 104)
    Public Shared TransferSize As New PROPERTYKEY(New Guid("FCEFF153-E839-4CF3-A9E7-EA22832094B8"), 105)
    ''' <summary>
    ''' VolumeId (446D16B1, 104) does not share a GUID with the Volume_ keys. Volume_FileSystem and
    ''' Volume_IsRoot use 9B174B35, and Volume_IsMappedDrive uses 149C0B69. Under 446D16B1, 101 to
    ''' 103 are unused in this table.
    ''' </summary>
    Public Shared VolumeId As New PROPERTYKEY(New Guid("446D16B1-8DAD-4870-A748-402EA43D788C"), 104)
    Public Shared ZoneIdentifier As New PROPERTYKEY(New Guid("502CFEAB-47EB-459C-B960-E6D8728F7701"), 100)

    ''' <summary>
    ''' Three prefixes are close here: Device_ with this single entry, DeviceInterface_ and
    ''' Devices_. Device_PrinterURL (0B48F35A, 15) is under none of the DeviceInterface_ printer
    ''' GUIDs.
    ''' </summary>
    Public Shared Device_PrinterURL As New PROPERTYKEY(New Guid("0B48F35A-BE6E-4F17-B108-3C4073D1669A"), 15)
    ''' <summary>
    ''' Under 2BD67D8B the table uses DeviceAddress 1, ServiceGuid 2, Flags 3, Manufacturer 4,
    ''' ModelNumber 5, VendorIdSource 6, VendorId 7, ProductId 8, ProductVersion 9,
    ''' LastConnectedTime 11, and Devices_Aep_Bluetooth_LastSeenTime 12. Only 10 is unused between 1
    ''' and 12.
    ''' </summary>
    Public Shared DeviceInterface_Bluetooth_DeviceAddress As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 1)
    Public Shared DeviceInterface_Bluetooth_Flags As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 3)
    Public Shared DeviceInterface_Bluetooth_LastConnectedTime As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 11)
    Public Shared DeviceInterface_Bluetooth_Manufacturer As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 4)
    Public Shared DeviceInterface_Bluetooth_ModelNumber As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 5)
    Public Shared DeviceInterface_Bluetooth_ProductId As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 8)
    Public Shared DeviceInterface_Bluetooth_ProductVersion As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 9)
    Public Shared DeviceInterface_Bluetooth_ServiceGuid As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 2)
    Public Shared DeviceInterface_Bluetooth_VendorId As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 7)
    Public Shared DeviceInterface_Bluetooth_VendorIdSource As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 6)
    ''' <summary>
    ''' The Hid keys share CBF38310 and use 2 to 7.
    ''' </summary>
    Public Shared DeviceInterface_Hid_IsReadOnly As New PROPERTYKEY(New Guid("CBF38310-4A17-4310-A1EB-247F0B67593B"), 4)
    ''' <summary>
    ''' Hid_VendorId is 5 and Hid_ProductId is 6 under CBF38310, whereas the Serial and WinUsb sets
    ''' put VendorId at 2 and ProductId at 3. The Hid numbers cannot be copied from those sets.
    ''' </summary>
    Public Shared DeviceInterface_Hid_ProductId As New PROPERTYKEY(New Guid("CBF38310-4A17-4310-A1EB-247F0B67593B"), 6)
    Public Shared DeviceInterface_Hid_UsageId As New PROPERTYKEY(New Guid("CBF38310-4A17-4310-A1EB-247F0B67593B"), 3)
    Public Shared DeviceInterface_Hid_UsagePage As New PROPERTYKEY(New Guid("CBF38310-4A17-4310-A1EB-247F0B67593B"), 2)
    Public Shared DeviceInterface_Hid_VendorId As New PROPERTYKEY(New Guid("CBF38310-4A17-4310-A1EB-247F0B67593B"), 5)
    Public Shared DeviceInterface_Hid_VersionNumber As New PROPERTYKEY(New Guid("CBF38310-4A17-4310-A1EB-247F0B67593B"), 7)
    ''' <summary>
    ''' The five DeviceInterface_ printer keys each use a different GUID and a different number (14,
    ''' 11, 3, 10 and 12), so none can be derived from another.
    ''' </summary>
    Public Shared DeviceInterface_PrinterDriverDirectory As New PROPERTYKEY(New Guid("847C66DE-B8D6-4AF9-ABC3-6F4F926BC039"), 14)
    Public Shared DeviceInterface_PrinterDriverName As New PROPERTYKEY(New Guid("AFC47170-14F5-498C-8F30-B0D19BE449C6"), 11)
    Public Shared DeviceInterface_PrinterEnumerationFlag As New PROPERTYKEY(New Guid("A00742A1-CD8C-4B37-95AB-70755587767A"), 3)
    Public Shared DeviceInterface_PrinterName As New PROPERTYKEY(New Guid("0A7B84EF-0C27-463F-84EF-06C5070001BE"), 10)
    Public Shared DeviceInterface_PrinterPortName As New PROPERTYKEY(New Guid("EEC7B761-6F94-41B1-949F-C729720DD13C"), 12)
    Public Shared DeviceInterface_Proximity_SupportsNfc As New PROPERTYKEY(New Guid("FB3842CD-9E2A-4F83-8FCC-4B0761139AE9"), 2)
    ''' <summary>
    ''' The Serial keys share 4C6BF15C with 2 to 4, and the WinUsb keys below share 95E127B5
    ''' with 2 to 7.
    ''' </summary>
    Public Shared DeviceInterface_Serial_PortName As New PROPERTYKEY(New Guid("4C6BF15C-4C03-4AAC-91F5-64C0F852BCF4"), 4)
    ''' <summary>
    ''' Serial_UsbProductId (4C6BF15C, 3) and WinUsb_UsbProductId (95E127B5, 3) share a number but
    ''' not a GUID, and the two UsbVendorId keys likewise share 2. A Serial line copied and renamed
    ''' without changing its GUID would still name the Serial key.
    ''' </summary>
    Public Shared DeviceInterface_Serial_UsbProductId As New PROPERTYKEY(New Guid("4C6BF15C-4C03-4AAC-91F5-64C0F852BCF4"), 3)
    Public Shared DeviceInterface_Serial_UsbVendorId As New PROPERTYKEY(New Guid("4C6BF15C-4C03-4AAC-91F5-64C0F852BCF4"), 2)
    Public Shared DeviceInterface_WinUsb_DeviceInterfaceClasses As New PROPERTYKEY(New Guid("95E127B5-79CC-4E83-9C9E-8422187B3E0E"), 7)
    Public Shared DeviceInterface_WinUsb_UsbClass As New PROPERTYKEY(New Guid("95E127B5-79CC-4E83-9C9E-8422187B3E0E"), 4)
    Public Shared DeviceInterface_WinUsb_UsbProductId As New PROPERTYKEY(New Guid("95E127B5-79CC-4E83-9C9E-8422187B3E0E"), 3)
    Public Shared DeviceInterface_WinUsb_UsbProtocol As New PROPERTYKEY(New Guid("95E127B5-79CC-4E83-9C9E-8422187B3E0E"), 6)
    Public Shared DeviceInterface_WinUsb_UsbSubClass As New PROPERTYKEY(New Guid("95E127B5-79CC-4E83-9C9E-8422187B3E0E"), 5)
    Public Shared DeviceInterface_WinUsb_UsbVendorId As New PROPERTYKEY(New Guid("95E127B5-79CC-4E83-9C9E-8422187B3E0E"), 2)

    ''' <summary>
    ''' Devices_Aep_ spans three GUIDs: 3B2CE006 for AepId 8 and ProtocolId 5, E7C3FB29 for
    ''' ContainerId 2 and CanPair 3, and A35996AB for the rest, which use 3 to 7, 9, 12, 16 and
    ''' 17.
    ''' </summary>
    Public Shared Devices_Aep_AepId As New PROPERTYKEY(New Guid("3B2CE006-5E61-4FDE-BAB8-9B8AAC9B26DF"), 8)
    ''' <summary>
    ''' The class-of-device keys share 5FBD34CD and use 2 to 12.
    ''' </summary>
    Public Shared Devices_Aep_Bluetooth_Cod_Major As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 2)
    ''' <summary>
    ''' Under 5FBD34CD Major is 2 and Minor is 3. The nine Services_ keys take 4 to 12 in an order
    ''' that is not alphabetical: LimitedDiscovery 4, Positioning 5, Networking 6, Rendering 7,
    ''' Capturing 8, ObjectXfer 9, Audio 10, Telephony 11 and Information 12.
    ''' </summary>
    Public Shared Devices_Aep_Bluetooth_Cod_Minor As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 3)
    Public Shared Devices_Aep_Bluetooth_Cod_Services_Audio As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 10)
    Public Shared Devices_Aep_Bluetooth_Cod_Services_Capturing As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 8)
    Public Shared Devices_Aep_Bluetooth_Cod_Services_Information As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 12)
    Public Shared Devices_Aep_Bluetooth_Cod_Services_LimitedDiscovery As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 4)
    Public Shared Devices_Aep_Bluetooth_Cod_Services_Networking As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 6)
    Public Shared Devices_Aep_Bluetooth_Cod_Services_ObjectXfer As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 9)
    Public Shared Devices_Aep_Bluetooth_Cod_Services_Positioning As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 5)
    Public Shared Devices_Aep_Bluetooth_Cod_Services_Rendering As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 7)
    Public Shared Devices_Aep_Bluetooth_Cod_Services_Telephony As New PROPERTYKEY(New Guid("5FBD34CD-561A-412E-BA98-478A6B0FEF1D"), 11)
    ''' <summary>
    ''' LastSeenTime is 12 under 2BD67D8B, the DeviceInterface_Bluetooth GUID, not under the
    ''' class-of-device GUID 5FBD34CD around it.
    ''' </summary>
    Public Shared Devices_Aep_Bluetooth_LastSeenTime As New PROPERTYKEY(New Guid("2BD67D8B-8BEB-48D5-87E0-6CDA3428040A"), 12)
    ''' <summary>
    ''' The Bluetooth LE keys share 995EF0B0 with 1, 4, 5, 6 and 8.
    ''' </summary>
    Public Shared Devices_Aep_Bluetooth_Le_AddressType As New PROPERTYKEY(New Guid("995EF0B0-7EB3-4A8B-B9CE-068BB3F4AF69"), 4)
    ''' <summary>
    ''' Under 995EF0B0 the numbers 2, 3 and 7 are unused in this table.
    ''' </summary>
    Public Shared Devices_Aep_Bluetooth_Le_Appearance As New PROPERTYKEY(New Guid("995EF0B0-7EB3-4A8B-B9CE-068BB3F4AF69"), 1)
    Public Shared Devices_Aep_Bluetooth_Le_Appearance_Category As New PROPERTYKEY(New Guid("995EF0B0-7EB3-4A8B-B9CE-068BB3F4AF69"), 5)
    Public Shared Devices_Aep_Bluetooth_Le_Appearance_Subcategory As New PROPERTYKEY(New Guid("995EF0B0-7EB3-4A8B-B9CE-068BB3F4AF69"), 6)
    Public Shared Devices_Aep_Bluetooth_Le_IsConnectable As New PROPERTYKEY(New Guid("995EF0B0-7EB3-4A8B-B9CE-068BB3F4AF69"), 8)
    ''' <summary>
    ''' Devices_Aep_CanPair (E7C3FB29, 3) and Devices_AepContainer_CanPair (0BBA1EDE, 3) share the
    ''' number but not the GUID.
    ''' </summary>
    Public Shared Devices_Aep_CanPair As New PROPERTYKEY(New Guid("E7C3FB29-CAA7-4F47-8C8B-BE59B330D4C5"), 3)
    Public Shared Devices_Aep_Category As New PROPERTYKEY(New Guid("A35996AB-11CF-4935-8B61-A6761081ECDF"), 17)
    ''' <summary>
    ''' Four ContainerId keys exist: Devices_Aep_ContainerId (E7C3FB29, 2),
    ''' Devices_AepContainer_ContainerId (0BBA1EDE, 12), Devices_AepService_ContainerId
    ''' (71724756, 4) and Devices_ContainerId (8C7ED206, 2). The full name picks the key.
    ''' </summary>
    Public Shared Devices_Aep_ContainerId As New PROPERTYKEY(New Guid("E7C3FB29-CAA7-4F47-8C8B-BE59B330D4C5"), 2)
    ''' <summary>
    ''' Devices_Aep_DeviceAddress (A35996AB, 12), DeviceInterface_Bluetooth_DeviceAddress (2BD67D8B,
    ''' 1) and Devices_WiFiDirect_DeviceAddress (1506935D, 13) are three keys.
    ''' </summary>
    Public Shared Devices_Aep_DeviceAddress As New PROPERTYKEY(New Guid("A35996AB-11CF-4935-8B61-A6761081ECDF"), 12)
    ''' <summary>
    ''' Devices_Aep_IsConnected (A35996AB, 7), Devices_WiFiDirect_IsConnected (1506935D, 5),
    ''' Devices_Connected (78C34FC8, 55) and Devices_IsNetworkConnected (78C34FC8, 85) are four
    ''' separate keys.
    ''' </summary>
    Public Shared Devices_Aep_IsConnected As New PROPERTYKEY(New Guid("A35996AB-11CF-4935-8B61-A6761081ECDF"), 7)
    ''' <summary>
    ''' Devices_Aep_IsPaired (A35996AB, 16), Devices_AepContainer_IsPaired (0BBA1EDE, 4),
    ''' Devices_AepService_ParentAepIsPaired (C9C141A9, 7) and Devices_Paired (78C34FC8, 56) are
    ''' four separate keys.
    ''' </summary>
    Public Shared Devices_Aep_IsPaired As New PROPERTYKEY(New Guid("A35996AB-11CF-4935-8B61-A6761081ECDF"), 16)
    ''' <summary>
    ''' Devices_Aep_IsPresent (A35996AB, 9), Devices_AepContainer_IsPresent (0BBA1EDE, 11) and
    ''' Devices_Present (540B947E, 5) are three separate keys.
    ''' </summary>
    Public Shared Devices_Aep_IsPresent As New PROPERTYKEY(New Guid("A35996AB-11CF-4935-8B61-A6761081ECDF"), 9)
    Public Shared Devices_Aep_Manufacturer As New PROPERTYKEY(New Guid("A35996AB-11CF-4935-8B61-A6761081ECDF"), 5)
    ''' <summary>
    ''' Devices_Aep_ModelId (A35996AB, 4), Devices_AepContainer_ModelIds (0BBA1EDE, 8) and
    ''' Devices_ModelId (80D81EA6, 2) are separate. The three ModelName keys use A35996AB 3,
    ''' 0BBA1EDE 7 and 656A3BB3 8194.
    ''' </summary>
    Public Shared Devices_Aep_ModelId As New PROPERTYKEY(New Guid("A35996AB-11CF-4935-8B61-A6761081ECDF"), 4)
    Public Shared Devices_Aep_ModelName As New PROPERTYKEY(New Guid("A35996AB-11CF-4935-8B61-A6761081ECDF"), 3)
    ''' <summary>
    ''' PointOfService_ConnectionTypes uses D4BF61B3 with 6, a GUID no other entry in this table
    ''' uses.
    ''' </summary>
    Public Shared Devices_Aep_PointOfService_ConnectionTypes As New PROPERTYKEY(New Guid("D4BF61B3-442E-4ADA-882D-FA7B70C832D9"), 6)
    ''' <summary>
    ''' Devices_Aep_ProtocolId (3B2CE006, 5), Devices_AepService_ProtocolId (C9C141A9, 5) and
    ''' Devices_AepContainer_ProtocolIds (0BBA1EDE, 13) are three keys. The first two match in
    ''' number but not in GUID.
    ''' </summary>
    Public Shared Devices_Aep_ProtocolId As New PROPERTYKEY(New Guid("3B2CE006-5E61-4FDE-BAB8-9B8AAC9B26DF"), 5)
    Public Shared Devices_Aep_SignalStrength As New PROPERTYKEY(New Guid("A35996AB-11CF-4935-8B61-A6761081ECDF"), 6)
    ''' <summary>
    ''' AepContainer keys split over two GUIDs. 0BBA1EDE takes 2 to 4, 6 to 9 and 11 to 13.
    ''' 6AF55D45 takes the Supports keys, SupportedUriSchemes 5 and
    ''' DialProtocol_InstalledApplications 6.
    ''' </summary>
    Public Shared Devices_AepContainer_CanPair As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 3)
    Public Shared Devices_AepContainer_Categories As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 9)
    Public Shared Devices_AepContainer_Children As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 2)
    Public Shared Devices_AepContainer_ContainerId As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 12)
    ''' <summary>
    ''' Devices_AepContainer_DialProtocol_InstalledApplications (6AF55D45, 6) and
    ''' Devices_DialProtocol_InstalledApplications (6845CC72, 3) are separate keys.
    ''' </summary>
    Public Shared Devices_AepContainer_DialProtocol_InstalledApplications As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 6)
    Public Shared Devices_AepContainer_IsPaired As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 4)
    Public Shared Devices_AepContainer_IsPresent As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 11)
    Public Shared Devices_AepContainer_Manufacturer As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 6)
    Public Shared Devices_AepContainer_ModelIds As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 8)
    Public Shared Devices_AepContainer_ModelName As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 7)
    Public Shared Devices_AepContainer_ProtocolIds As New PROPERTYKEY(New Guid("0BBA1EDE-7566-4F47-90EC-25FC567CED2A"), 13)
    ''' <summary>
    ''' Every number from 2 to 14 is taken under 6AF55D45, so a new key there has to fall outside
    ''' that range. Under 0BBA1EDE, 5 and 10 are unused between 2 and 13.
    ''' </summary>
    Public Shared Devices_AepContainer_SupportedUriSchemes As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 5)
    Public Shared Devices_AepContainer_SupportsAudio As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 2)
    Public Shared Devices_AepContainer_SupportsCapturing As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 11)
    Public Shared Devices_AepContainer_SupportsImages As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 4)
    Public Shared Devices_AepContainer_SupportsInformation As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 14)
    Public Shared Devices_AepContainer_SupportsLimitedDiscovery As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 7)
    Public Shared Devices_AepContainer_SupportsNetworking As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 9)
    Public Shared Devices_AepContainer_SupportsObjectTransfer As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 12)
    Public Shared Devices_AepContainer_SupportsPositioning As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 8)
    Public Shared Devices_AepContainer_SupportsRendering As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 10)
    Public Shared Devices_AepContainer_SupportsTelephony As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 13)
    Public Shared Devices_AepContainer_SupportsVideo As New PROPERTYKEY(New Guid("6AF55D45-38DB-4495-ACB0-D4728A3B8314"), 3)
    ''' <summary>
    ''' AepService keys use C9C141A9 with 2, 5, 6 and 7, 71724756 with 2, 3 and 4, 9744311E with
    ''' 5 and 6, and A399AAC7 with 2.
    ''' </summary>
    Public Shared Devices_AepService_AepId As New PROPERTYKEY(New Guid("C9C141A9-1B4C-4F17-A9D1-F298538CADB8"), 6)
    Public Shared Devices_AepService_Bluetooth_CacheMode As New PROPERTYKEY(New Guid("9744311E-7951-4B2E-B6F0-ECB293CAC119"), 5)
    ''' <summary>
    ''' Devices_AepService_Bluetooth_ServiceGuid (A399AAC7, 2) and
    ''' DeviceInterface_Bluetooth_ServiceGuid (2BD67D8B, 2) share the number but not the GUID.
    ''' </summary>
    Public Shared Devices_AepService_Bluetooth_ServiceGuid As New PROPERTYKEY(New Guid("A399AAC7-C265-474E-B073-FFCE57721716"), 2)
    Public Shared Devices_AepService_Bluetooth_TargetDevice As New PROPERTYKEY(New Guid("9744311E-7951-4B2E-B6F0-ECB293CAC119"), 6)
    Public Shared Devices_AepService_ContainerId As New PROPERTYKEY(New Guid("71724756-3E74-4432-9B59-E7B2F668A593"), 4)
    ''' <summary>
    ''' Devices_AepService_FriendlyName (71724756, 2) and Devices_FriendlyName (656A3BB3, 12288) are
    ''' separate keys.
    ''' </summary>
    Public Shared Devices_AepService_FriendlyName As New PROPERTYKEY(New Guid("71724756-3E74-4432-9B59-E7B2F668A593"), 2)
    ''' <summary>
    ''' IoT_ServiceInterfaces is an AepService key under a fifth GUID, 79D94E82, with 2.
    ''' </summary>
    Public Shared Devices_AepService_IoT_ServiceInterfaces As New PROPERTYKEY(New Guid("79D94E82-4D79-45AA-821A-74858B4E4CA6"), 2)
    Public Shared Devices_AepService_ParentAepIsPaired As New PROPERTYKEY(New Guid("C9C141A9-1B4C-4F17-A9D1-F298538CADB8"), 7)
    Public Shared Devices_AepService_ProtocolId As New PROPERTYKEY(New Guid("C9C141A9-1B4C-4F17-A9D1-F298538CADB8"), 5)
    Public Shared Devices_AepService_ServiceClassId As New PROPERTYKEY(New Guid("71724756-3E74-4432-9B59-E7B2F668A593"), 3)
    ''' <summary>
    ''' Devices_AepService_ServiceId (C9C141A9, 2), Devices_AepService_ServiceClassId (71724756, 3)
    ''' and Devices_ServiceId (656A3BB3, 16385) are three keys.
    ''' </summary>
    Public Shared Devices_AepService_ServiceId As New PROPERTYKEY(New Guid("C9C141A9-1B4C-4F17-A9D1-F298538CADB8"), 2)
    ''' <summary>
    ''' Devices_AppPackageFamilyName and Devices_GlyphIcon share 51236583 with 100 and 123.
    ''' </summary>
    Public Shared Devices_AppPackageFamilyName As New PROPERTYKEY(New Guid("51236583-0C4A-4FE8-B81F-166AEC13F510"), 100)
    ''' <summary>
    ''' The numeral in a name does not give the number: SensitivityInDbfs is 3 and
    ''' SensitivityInDbfs2 is 5, with SignalToNoiseRatioInDb at 4 between them.
    ''' </summary>
    Public Shared Devices_AudioDevice_Microphone_SensitivityInDbfs As New PROPERTYKEY(New Guid("8943B373-388C-4395-B557-BC6DBAFFAFDB"), 3)
    Public Shared Devices_AudioDevice_Microphone_SensitivityInDbfs2 As New PROPERTYKEY(New Guid("8943B373-388C-4395-B557-BC6DBAFFAFDB"), 5)
    Public Shared Devices_AudioDevice_Microphone_SignalToNoiseRatioInDb As New PROPERTYKEY(New Guid("8943B373-388C-4395-B557-BC6DBAFFAFDB"), 4)
    Public Shared Devices_AudioDevice_RawProcessingSupported As New PROPERTYKEY(New Guid("8943B373-388C-4395-B557-BC6DBAFFAFDB"), 2)
    ''' <summary>
    ''' SpeechProcessingSupported is under FB1DE864 with 2, not under 8943B373 with the other
    ''' AudioDevice keys, where 2 is already RawProcessingSupported.
    ''' </summary>
    Public Shared Devices_AudioDevice_SpeechProcessingSupported As New PROPERTYKEY(New Guid("FB1DE864-E06D-47F4-82A6-8A0AEF44493C"), 2)
    ''' <summary>
    ''' 49CD1F76 carries SignalStrength 2, TextMessages 3, NewPictures 4, MissedCalls 5,
    ''' Voicemail 6, NetworkName 7, NetworkType 8, Roaming 9, BatteryLife 10, ChargingState 11,
    ''' StorageCapacity 12, StorageFreeSpace 13, StorageFreeSpacePercent 14, BatteryPlusCharging
    ''' 22 and BatteryPlusChargingText 23.
    ''' </summary>
    Public Shared Devices_BatteryLife As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 10)
    ''' <summary>
    ''' BatteryPlusCharging 22 and its Text key 23 sit well above BatteryLife 10. Under 49CD1F76, 15
    ''' to 21 are unused in this table.
    ''' </summary>
    Public Shared Devices_BatteryPlusCharging As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 22)
    Public Shared Devices_BatteryPlusChargingText As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 23)
    ''' <summary>
    ''' 78C34FC8 carries 52, 55 to 57, 70, 71, 77, 81 to 86, 90 to 92, 94 and 256 among the
    ''' Devices_ keys. A new number has to avoid all of them.
    ''' </summary>
    Public Shared Devices_Category As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 91)
    Public Shared Devices_CategoryGroup As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 94)
    Public Shared Devices_CategoryIds As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 90)
    Public Shared Devices_CategoryPlural As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 92)
    Public Shared Devices_ChargingState As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 11)
    ''' <summary>
    ''' Devices_Children and Devices_Parent share 4340A6C5 with 9 and 8.
    ''' </summary>
    Public Shared Devices_Children As New PROPERTYKEY(New Guid("4340A6C5-93FA-4706-972C-7B648008A5A7"), 9)
    ''' <summary>
    ''' A45C254E carries HardwareIds 3, CompatibleIds 4, ClassGuid 10, DeviceManufacturer 13,
    ''' DeviceCapabilities 17, DeviceCharacteristics 29 and LocationPaths 37.
    ''' </summary>
    Public Shared Devices_ClassGuid As New PROPERTYKEY(New Guid("A45C254E-DF1C-4EFD-8020-67D146A850E0"), 10)
    Public Shared Devices_CompatibleIds As New PROPERTYKEY(New Guid("A45C254E-DF1C-4EFD-8020-67D146A850E0"), 4)
    Public Shared Devices_Connected As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 55)
    ''' <summary>
    ''' Devices_ContainerId and Devices_InLocalMachineContainer share 8C7ED206 with 2 and 4, leaving
    ''' 3 unused. Devices_LocalMachine (78C34FC8, 70) is a different key.
    ''' </summary>
    Public Shared Devices_ContainerId As New PROPERTYKEY(New Guid("8C7ED206-3F8A-4827-B3AB-AE9E1FAEFC6C"), 2)
    ''' <summary>
    ''' The three tooltip keys share 880F70A2, and their number order is Shared 151, Networked 152,
    ''' Default 153, the reverse of the order they are listed in.
    ''' </summary>
    Public Shared Devices_DefaultTooltip As New PROPERTYKEY(New Guid("880F70A2-6082-47AC-8AAB-A739D1A300C3"), 153)
    Public Shared Devices_DeviceCapabilities As New PROPERTYKEY(New Guid("A45C254E-DF1C-4EFD-8020-67D146A850E0"), 17)
    Public Shared Devices_DeviceCharacteristics As New PROPERTYKEY(New Guid("A45C254E-DF1C-4EFD-8020-67D146A850E0"), 29)
    ''' <summary>
    ''' Here the numeral does follow the number: DeviceDescription1 is 81 and DeviceDescription2 is
    ''' 82 under 78C34FC8.
    ''' </summary>
    Public Shared Devices_DeviceDescription1 As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 81)
    Public Shared Devices_DeviceDescription2 As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 82)
    ''' <summary>
    ''' Under 540B947E the table uses Present 5, DeviceHasProblem 6 and PhysicalDeviceLocation 9.
    ''' Devices_NotWorkingProperly (78C34FC8, 83) is a separate key.
    ''' </summary>
    Public Shared Devices_DeviceHasProblem As New PROPERTYKEY(New Guid("540B947E-8B40-45BC-A8A2-6A0B894CBDA2"), 6)
    Public Shared Devices_DeviceInstanceId As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 256)
    ''' <summary>
    ''' DeviceManufacturer (A45C254E, 13), Devices_Manufacturer (656A3BB3, 8192),
    ''' Devices_Aep_Manufacturer and Devices_AepContainer_Manufacturer are four separate keys.
    ''' </summary>
    Public Shared Devices_DeviceManufacturer As New PROPERTYKEY(New Guid("A45C254E-DF1C-4EFD-8020-67D146A850E0"), 13)
    Public Shared Devices_DevObjectType As New PROPERTYKEY(New Guid("13673F42-A3D6-49F6-B4DA-AE46E0C5237C"), 2)
    Public Shared Devices_DialProtocol_InstalledApplications As New PROPERTYKEY(New Guid("6845CC72-1B71-48C3-AF86-B09171A19B14"), 3)
    ''' <summary>
    ''' DiscoveryMethod at 52 is the lowest number this table uses under 78C34FC8, and
    ''' DeviceInstanceId at 256 is the highest.
    ''' </summary>
    Public Shared Devices_DiscoveryMethod As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 52)
    ''' <summary>
    ''' The Dnssd keys share BF79C0AB and use 2 to 12.
    ''' </summary>
    Public Shared Devices_Dnssd_Domain As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 3)
    Public Shared Devices_Dnssd_FullName As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 5)
    Public Shared Devices_Dnssd_HostName As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 7)
    Public Shared Devices_Dnssd_InstanceName As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 4)
    Public Shared Devices_Dnssd_NetworkAdapterId As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 11)
    Public Shared Devices_Dnssd_PortNumber As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 12)
    ''' <summary>
    ''' Devices_Dnssd_Priority (BF79C0AB, 9) and Priority (9C1FCF74, 5) are unrelated keys.
    ''' </summary>
    Public Shared Devices_Dnssd_Priority As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 9)
    Public Shared Devices_Dnssd_ServiceName As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 2)
    Public Shared Devices_Dnssd_TextAttributes As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 6)
    Public Shared Devices_Dnssd_Ttl As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 10)
    Public Shared Devices_Dnssd_Weight As New PROPERTYKEY(New Guid("BF79C0AB-BB74-4CEE-B070-470B5AE202EA"), 8)
    ''' <summary>
    ''' 656A3BB3 uses 8192, 8194, 8195, 8198, 12288, 12297, 16384 and 16385. These are far apart
    ''' and cannot be derived from each other, so each is copied as written.
    ''' </summary>
    Public Shared Devices_FriendlyName As New PROPERTYKEY(New Guid("656A3BB3-ECC0-43FD-8477-4AE0404A96CD"), 12288)
    ''' <summary>
    ''' Under D08DD4C0 the table uses InterfacePaths 2, FunctionPaths 3, PrimaryCategory 10, and
    ''' Status1, Status2 and Status at 257, 258 and 259.
    ''' </summary>
    Public Shared Devices_FunctionPaths As New PROPERTYKEY(New Guid("D08DD4C0-3A9E-462E-8290-7B636B2576B9"), 3)
    Public Shared Devices_GlyphIcon As New PROPERTYKEY(New Guid("51236583-0C4A-4FE8-B81F-166AEC13F510"), 123)
    ''' <summary>
    ''' HardwareIds 3 and CompatibleIds 4 are adjacent under A45C254E, while the other keys there
    ''' are spread from 10 to 37.
    ''' </summary>
    Public Shared Devices_HardwareIds As New PROPERTYKEY(New Guid("A45C254E-DF1C-4EFD-8020-67D146A850E0"), 3)
    Public Shared Devices_Icon As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 57)
    Public Shared Devices_InLocalMachineContainer As New PROPERTYKEY(New Guid("8C7ED206-3F8A-4827-B3AB-AE9E1FAEFC6C"), 4)
    ''' <summary>
    ''' Under 026E516E the table uses InterfaceEnabled 3, InterfaceClassGuid 4, RestrictedInterface
    ''' 6 and SchematicName 9.
    ''' </summary>
    Public Shared Devices_InterfaceClassGuid As New PROPERTYKEY(New Guid("026E516E-B814-414B-83CD-856D6FEF4822"), 4)
    Public Shared Devices_InterfaceEnabled As New PROPERTYKEY(New Guid("026E516E-B814-414B-83CD-856D6FEF4822"), 3)
    Public Shared Devices_InterfacePaths As New PROPERTYKEY(New Guid("D08DD4C0-3A9E-462E-8290-7B636B2576B9"), 2)
    Public Shared Devices_IpAddress As New PROPERTYKEY(New Guid("656A3BB3-ECC0-43FD-8477-4AE0404A96CD"), 12297)
    Public Shared Devices_IsDefault As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 86)
    Public Shared Devices_IsNetworkConnected As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 85)
    ''' <summary>
    ''' Devices_IsShared (78C34FC8, 84) and IsShared (EF884C5B, 100) are different keys.
    ''' </summary>
    Public Shared Devices_IsShared As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 84)
    Public Shared Devices_IsSoftwareInstalling As New PROPERTYKEY(New Guid("83DA6326-97A6-4088-9453-A1923F573B29"), 9)
    Public Shared Devices_LaunchDeviceStageFromExplorer As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 77)
    Public Shared Devices_LocalMachine As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 70)
    ''' <summary>
    ''' LocationPaths (A45C254E, 37), InterfacePaths and FunctionPaths (D08DD4C0, 2 and 3), and
    ''' PhysicalDeviceLocation (540B947E, 9) are four separate keys.
    ''' </summary>
    Public Shared Devices_LocationPaths As New PROPERTYKEY(New Guid("A45C254E-DF1C-4EFD-8020-67D146A850E0"), 37)
    Public Shared Devices_Manufacturer As New PROPERTYKEY(New Guid("656A3BB3-ECC0-43FD-8477-4AE0404A96CD"), 8192)
    Public Shared Devices_MetadataPath As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 71)
    Public Shared Devices_MicrophoneArray_Geometry As New PROPERTYKEY(New Guid("A1829EA2-27EB-459E-935D-B2FAD7B07762"), 2)
    Public Shared Devices_MissedCalls As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 5)
    Public Shared Devices_ModelId As New PROPERTYKEY(New Guid("80D81EA6-7473-4B0C-8216-EFC11A2C4C8B"), 2)
    Public Shared Devices_ModelName As New PROPERTYKEY(New Guid("656A3BB3-ECC0-43FD-8477-4AE0404A96CD"), 8194)
    ''' <summary>
    ''' Devices_ModelNumber (656A3BB3, 8195) and DeviceInterface_Bluetooth_ModelNumber (2BD67D8B, 5)
    ''' are separate keys.
    ''' </summary>
    Public Shared Devices_ModelNumber As New PROPERTYKEY(New Guid("656A3BB3-ECC0-43FD-8477-4AE0404A96CD"), 8195)
    Public Shared Devices_NetworkedTooltip As New PROPERTYKEY(New Guid("880F70A2-6082-47AC-8AAB-A739D1A300C3"), 152)
    Public Shared Devices_NetworkName As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 7)
    Public Shared Devices_NetworkType As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 8)
    Public Shared Devices_NewPictures As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 4)
    ''' <summary>
    ''' Devices_Notification and Devices_NotificationStore share 06704B0C with 3 and 2. The
    ''' Notifications_ keys below use other GUIDs.
    ''' </summary>
    Public Shared Devices_Notification As New PROPERTYKEY(New Guid("06704B0C-E830-4C81-9178-91E4E95A80A0"), 3)
    ''' <summary>
    ''' Each Notifications_ key has its own GUID with 2, except StorageFullLinkText, which shares
    ''' A0E00EE1 with StorageFull and takes 3.
    ''' </summary>
    Public Shared Devices_Notifications_LowBattery As New PROPERTYKEY(New Guid("C4C07F2B-8524-4E66-AE3A-A6235F103BEB"), 2)
    Public Shared Devices_Notifications_MissedCall As New PROPERTYKEY(New Guid("6614EF48-4EFE-4424-9EDA-C79F404EDF3E"), 2)
    Public Shared Devices_Notifications_NewMessage As New PROPERTYKEY(New Guid("2BE9260A-2012-4742-A555-F41B638B7DCB"), 2)
    Public Shared Devices_Notifications_NewVoicemail As New PROPERTYKEY(New Guid("59569556-0A08-4212-95B9-FAE2AD6413DB"), 2)
    Public Shared Devices_Notifications_StorageFull As New PROPERTYKEY(New Guid("A0E00EE1-F0C7-4D41-B8E7-26A7BD8D38B0"), 2)
    Public Shared Devices_Notifications_StorageFullLinkText As New PROPERTYKEY(New Guid("A0E00EE1-F0C7-4D41-B8E7-26A7BD8D38B0"), 3)
    Public Shared Devices_NotificationStore As New PROPERTYKEY(New Guid("06704B0C-E830-4C81-9178-91E4E95A80A0"), 2)
    Public Shared Devices_NotWorkingProperly As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 83)
    Public Shared Devices_Paired As New PROPERTYKEY(New Guid("78C34FC8-104A-4ACA-9EA4-524D52996E57"), 56)
    ''' <summary>
    ''' The two Panel keys share 8DBC9C86, with PanelId 2 and PanelGroup 3.
    ''' </summary>
    Public Shared Devices_Panel_PanelGroup As New PROPERTYKEY(New Guid("8DBC9C86-97A9-4BFF-9BC6-BFE95D3E6DAD"), 3)
    Public Shared Devices_Panel_PanelId As New PROPERTYKEY(New Guid("8DBC9C86-97A9-4BFF-9BC6-BFE95D3E6DAD"), 2)
    Public Shared Devices_Parent As New PROPERTYKEY(New Guid("4340A6C5-93FA-4706-972C-7B648008A5A7"), 8)
    Public Shared Devices_PhysicalDeviceLocation As New PROPERTYKEY(New Guid("540B947E-8B40-45BC-A8A2-6A0B894CBDA2"), 9)
    ''' <summary>
    ''' Under 3633DE59 the table uses PlaybackState 2, PlaybackTitle 3, RemainingDuration 4 and
    ''' PlaybackPositionPercent 5.
    ''' </summary>
    Public Shared Devices_PlaybackPositionPercent As New PROPERTYKEY(New Guid("3633DE59-6825-4381-A49B-9F6BA13A1471"), 5)
    Public Shared Devices_PlaybackState As New PROPERTYKEY(New Guid("3633DE59-6825-4381-A49B-9F6BA13A1471"), 2)
    Public Shared Devices_PlaybackTitle As New PROPERTYKEY(New Guid("3633DE59-6825-4381-A49B-9F6BA13A1471"), 3)
    Public Shared Devices_Present As New PROPERTYKEY(New Guid("540B947E-8B40-45BC-A8A2-6A0B894CBDA2"), 5)
    Public Shared Devices_PresentationUrl As New PROPERTYKEY(New Guid("656A3BB3-ECC0-43FD-8477-4AE0404A96CD"), 8198)
    Public Shared Devices_PrimaryCategory As New PROPERTYKEY(New Guid("D08DD4C0-3A9E-462E-8290-7B636B2576B9"), 10)
    Public Shared Devices_RemainingDuration As New PROPERTYKEY(New Guid("3633DE59-6825-4381-A49B-9F6BA13A1471"), 4)
    Public Shared Devices_RestrictedInterface As New PROPERTYKEY(New Guid("026E516E-B814-414B-83CD-856D6FEF4822"), 6)
    Public Shared Devices_Roaming As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 9)
    Public Shared Devices_SafeRemovalRequired As New PROPERTYKEY(New Guid("AFD97640-86A3-4210-B67C-289C41AABE55"), 2)
    Public Shared Devices_SchematicName As New PROPERTYKEY(New Guid("026E516E-B814-414B-83CD-856D6FEF4822"), 9)
    ''' <summary>
    ''' Devices_ServiceAddress (656A3BB3, 16384) and Devices_WiFiDirectServices_ServiceAddress
    ''' (31B37743, 2) are separate keys.
    ''' </summary>
    Public Shared Devices_ServiceAddress As New PROPERTYKEY(New Guid("656A3BB3-ECC0-43FD-8477-4AE0404A96CD"), 16384)
    Public Shared Devices_ServiceId As New PROPERTYKEY(New Guid("656A3BB3-ECC0-43FD-8477-4AE0404A96CD"), 16385)
    Public Shared Devices_SharedTooltip As New PROPERTYKEY(New Guid("880F70A2-6082-47AC-8AAB-A739D1A300C3"), 151)
    ''' <summary>
    ''' Devices_SignalStrength (49CD1F76, 2) and Devices_Aep_SignalStrength (A35996AB, 6) are
    ''' different keys.
    ''' </summary>
    Public Shared Devices_SignalStrength As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 2)
    Public Shared Devices_SmartCards_ReaderKind As New PROPERTYKEY(New Guid("D6B5B883-18BD-4B4D-B2EC-9E38AFFEDA82"), 2)
    ''' <summary>
    ''' The unsuffixed Status takes the highest of the three numbers: Status1 is 257, Status2 is
    ''' 258 and Status is 259.
    ''' </summary>
    Public Shared Devices_Status As New PROPERTYKEY(New Guid("D08DD4C0-3A9E-462E-8290-7B636B2576B9"), 259)
    Public Shared Devices_Status1 As New PROPERTYKEY(New Guid("D08DD4C0-3A9E-462E-8290-7B636B2576B9"), 257)
    Public Shared Devices_Status2 As New PROPERTYKEY(New Guid("D08DD4C0-3A9E-462E-8290-7B636B2576B9"), 258)
    ''' <summary>
    ''' Devices_StorageCapacity 12, StorageFreeSpace 13 and StorageFreeSpacePercent 14 are
    ''' consecutive under 49CD1F76.
    ''' </summary>
    Public Shared Devices_StorageCapacity As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 12)
    Public Shared Devices_StorageFreeSpace As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 13)
    Public Shared Devices_StorageFreeSpacePercent As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 14)
    Public Shared Devices_TextMessages As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 3)
    Public Shared Devices_Voicemail As New PROPERTYKEY(New Guid("49CD1F76-5626-4B17-A4E8-18B4AA1A2213"), 6)
    Public Shared Devices_WiaDeviceType As New PROPERTYKEY(New Guid("6BDD1FC6-810F-11D0-BEC7-08002BE2092F"), 2)
    ''' <summary>
    ''' Devices_WiFi_InterfaceGuid uses EF1167EB and Devices_Wwan_InterfaceGuid uses FF1167EB. The
    ''' two GUIDs differ only in the first hex digit and both keys use 2, so a one-character slip
    ''' turns one key into the other. Devices_WiFiDirect_InterfaceGuid (1506935D, 3) is a third key.
    ''' </summary>
    Public Shared Devices_WiFi_InterfaceGuid As New PROPERTYKEY(New Guid("EF1167EB-CBFC-4341-A568-A7C91A68982C"), 2)
    ''' <summary>
    ''' The WiFiDirect keys share 1506935D and use 2 to 13.
    ''' </summary>
    Public Shared Devices_WiFiDirect_DeviceAddress As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 13)
    Public Shared Devices_WiFiDirect_GroupId As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 4)
    Public Shared Devices_WiFiDirect_InformationElements As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 12)
    Public Shared Devices_WiFiDirect_InterfaceAddress As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 2)
    Public Shared Devices_WiFiDirect_InterfaceGuid As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 3)
    Public Shared Devices_WiFiDirect_IsConnected As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 5)
    Public Shared Devices_WiFiDirect_IsLegacyDevice As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 7)
    Public Shared Devices_WiFiDirect_IsMiracastLcpSupported As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 9)
    Public Shared Devices_WiFiDirect_IsVisible As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 6)
    Public Shared Devices_WiFiDirect_MiracastVersion As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 8)
    Public Shared Devices_WiFiDirect_Services As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 10)
    Public Shared Devices_WiFiDirect_SupportedChannelList As New PROPERTYKEY(New Guid("1506935D-E3E7-450F-8637-82233EBE5F6E"), 11)
    ''' <summary>
    ''' The WiFiDirectServices keys share 31B37743 and use 2 to 7.
    ''' </summary>
    Public Shared Devices_WiFiDirectServices_AdvertisementId As New PROPERTYKEY(New Guid("31B37743-7C5E-4005-93E6-E953F92B82E9"), 5)
    Public Shared Devices_WiFiDirectServices_RequestServiceInformation As New PROPERTYKEY(New Guid("31B37743-7C5E-4005-93E6-E953F92B82E9"), 7)
    Public Shared Devices_WiFiDirectServices_ServiceAddress As New PROPERTYKEY(New Guid("31B37743-7C5E-4005-93E6-E953F92B82E9"), 2)
    Public Shared Devices_WiFiDirectServices_ServiceConfigMethods As New PROPERTYKEY(New Guid("31B37743-7C5E-4005-93E6-E953F92B82E9"), 6)
    Public Shared Devices_WiFiDirectServices_ServiceInformation As New PROPERTYKEY(New Guid("31B37743-7C5E-4005-93E6-E953F92B82E9"), 4)
    Public Shared Devices_WiFiDirectServices_ServiceName As New PROPERTYKEY(New Guid("31B37743-7C5E-4005-93E6-E953F92B82E9"), 3)
    Public Shared Devices_WinPhone8CameraFlags As New PROPERTYKEY(New Guid("B7B4D61C-5A64-4187-A52E-B1539F359099"), 2)
    ''' <summary>
    ''' FF1167EB here and EF1167EB for the WiFi key differ in one hex digit, with the same number 2,
    ''' so compare the first character when editing either line.
    ''' </summary>
    Public Shared Devices_Wwan_InterfaceGuid As New PROPERTYKEY(New Guid("FF1167EB-CBFC-4341-A568-A7C91A68982C"), 2)

    ''' <summary>
    ''' The Storage keys share 4D1EBEE8 with 2, 3 and 4.
    ''' </summary>
    Public Shared Storage_Portable As New PROPERTYKEY(New Guid("4D1EBEE8-0803-4774-9842-B77DB50265E9"), 2)
    Public Shared Storage_RemovableMedia As New PROPERTYKEY(New Guid("4D1EBEE8-0803-4774-9842-B77DB50265E9"), 3)
    Public Shared Storage_SystemCritical As New PROPERTYKEY(New Guid("4D1EBEE8-0803-4774-9842-B77DB50265E9"), 4)

    ''' <summary>
    ''' The Document_ prefix does not pick a GUID. Document_ keys sit under F29F85E0 and D5CDD502 in
    ''' no pattern by name, while ClientID, Contributor, Division and DocumentID each have their own
    ''' GUID with 100.
    ''' </summary>
    Public Shared Document_ByteCount As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 4)
    Public Shared Document_CharacterCount As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 16)
    Public Shared Document_ClientID As New PROPERTYKEY(New Guid("276D7BB0-5B34-4FB0-AA4B-158ED12A1809"), 100)
    Public Shared Document_Contributor As New PROPERTYKEY(New Guid("F334115E-DA1B-4509-9B3D-119504DC7ABB"), 100)
    Public Shared Document_DateCreated As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 12)
    Public Shared Document_DatePrinted As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 11)
    Public Shared Document_DateSaved As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 13)
    Public Shared Document_Division As New PROPERTYKEY(New Guid("1E005EE6-BF27-428B-B01C-79676ACD2870"), 100)
    Public Shared Document_DocumentID As New PROPERTYKEY(New Guid("E08805C8-E395-40DF-80D2-54F0D6C43154"), 100)
    Public Shared Document_HiddenSlideCount As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 9)
    Public Shared Document_LastAuthor As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 8)
    Public Shared Document_LineCount As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 5)
    ''' <summary>
    ''' Document_Manager (D5CDD502, 14) is separate from the three JobInfo Manager keys under
    ''' 00F63DD8 (105, 112 and 118).
    ''' </summary>
    Public Shared Document_Manager As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 14)
    Public Shared Document_MultimediaClipCount As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 10)
    Public Shared Document_NoteCount As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 8)
    Public Shared Document_PageCount As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 14)
    Public Shared Document_ParagraphCount As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 6)
    Public Shared Document_PresentationFormat As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 3)
    Public Shared Document_RevisionNumber As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 9)
    Public Shared Document_Security As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 19)
    Public Shared Document_SlideCount As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 7)
    Public Shared Document_Template As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 7)
    Public Shared Document_TotalEditingTime As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 10)
    Public Shared Document_Version As New PROPERTYKEY(New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE"), 29)
    Public Shared Document_WordCount As New PROPERTYKEY(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), 15)
    ''' <summary>
    ''' The DRM keys share AEAC19E4 and use 2 to 7.
    ''' </summary>
    Public Shared DRM_DatePlayExpires As New PROPERTYKEY(New Guid("AEAC19E4-89AE-4508-B9B7-BB867ABEE2ED"), 6)
    Public Shared DRM_DatePlayStarts As New PROPERTYKEY(New Guid("AEAC19E4-89AE-4508-B9B7-BB867ABEE2ED"), 5)
    Public Shared DRM_Description As New PROPERTYKEY(New Guid("AEAC19E4-89AE-4508-B9B7-BB867ABEE2ED"), 3)
    Public Shared DRM_IsDisabled As New PROPERTYKEY(New Guid("AEAC19E4-89AE-4508-B9B7-BB867ABEE2ED"), 7)
    Public Shared DRM_IsProtected As New PROPERTYKEY(New Guid("AEAC19E4-89AE-4508-B9B7-BB867ABEE2ED"), 2)
    Public Shared DRM_PlayCount As New PROPERTYKEY(New Guid("AEAC19E4-89AE-4508-B9B7-BB867ABEE2ED"), 4)
    ''' <summary>
    ''' Each GPS value and its Numerator, Denominator and Ref keys have separate GUIDs, all with
    ''' 100. Nothing in this table ties the parts together, so each is read or written as an
    ''' independent key. The rational-style triples under Image_ and Photo_ follow the same
    ''' shape.
    ''' </summary>
    Public Shared GPS_Altitude As New PROPERTYKEY(New Guid("827EDB4F-5B73-44A7-891D-FDFFABEA35CA"), 100)
    Public Shared GPS_AltitudeDenominator As New PROPERTYKEY(New Guid("78342DCB-E358-4145-AE9A-6BFE4E0F9F51"), 100)
    Public Shared GPS_AltitudeNumerator As New PROPERTYKEY(New Guid("2DAD1EB7-816D-40D3-9EC3-C9773BE2AADE"), 100)
    Public Shared GPS_AltitudeRef As New PROPERTYKEY(New Guid("46AC629D-75EA-4515-867F-6DC4321C5844"), 100)
    Public Shared GPS_AreaInformation As New PROPERTYKEY(New Guid("972E333E-AC7E-49F1-8ADF-A70D07A9BCAB"), 100)
    Public Shared GPS_Date As New PROPERTYKEY(New Guid("3602C812-0F3B-45F0-85AD-603468D69423"), 100)
    Public Shared GPS_DestBearing As New PROPERTYKEY(New Guid("C66D4B3C-E888-47CC-B99F-9DCA3EE34DEA"), 100)
    Public Shared GPS_DestBearingDenominator As New PROPERTYKEY(New Guid("7ABCF4F8-7C3F-4988-AC91-8D2C2E97ECA5"), 100)
    Public Shared GPS_DestBearingNumerator As New PROPERTYKEY(New Guid("BA3B1DA9-86EE-4B5D-A2A4-A271A429F0CF"), 100)
    Public Shared GPS_DestBearingRef As New PROPERTYKEY(New Guid("9AB84393-2A0F-4B75-BB22-7279786977CB"), 100)
    Public Shared GPS_DestDistance As New PROPERTYKEY(New Guid("A93EAE04-6804-4F24-AC81-09B266452118"), 100)
    Public Shared GPS_DestDistanceDenominator As New PROPERTYKEY(New Guid("9BC2C99B-AC71-4127-9D1C-2596D0D7DCB7"), 100)
    Public Shared GPS_DestDistanceNumerator As New PROPERTYKEY(New Guid("2BDA47DA-08C6-4FE1-80BC-A72FC517C5D0"), 100)
    Public Shared GPS_DestDistanceRef As New PROPERTYKEY(New Guid("ED4DF2D3-8695-450B-856F-F5C1C53ACB66"), 100)
    Public Shared GPS_DestLatitude As New PROPERTYKEY(New Guid("9D1D7CC5-5C39-451C-86B3-928E2D18CC47"), 100)
    Public Shared GPS_DestLatitudeDenominator As New PROPERTYKEY(New Guid("3A372292-7FCA-49A7-99D5-E47BB2D4E7AB"), 100)
    Public Shared GPS_DestLatitudeNumerator As New PROPERTYKEY(New Guid("ECF4B6F6-D5A6-433C-BB92-4076650FC890"), 100)
    Public Shared GPS_DestLatitudeRef As New PROPERTYKEY(New Guid("CEA820B9-CE61-4885-A128-005D9087C192"), 100)
    Public Shared GPS_DestLongitude As New PROPERTYKEY(New Guid("47A96261-CB4C-4807-8AD3-40B9D9DBC6BC"), 100)
    Public Shared GPS_DestLongitudeDenominator As New PROPERTYKEY(New Guid("425D69E5-48AD-4900-8D80-6EB6B8D0AC86"), 100)
    Public Shared GPS_DestLongitudeNumerator As New PROPERTYKEY(New Guid("A3250282-FB6D-48D5-9A89-DBCACE75CCCF"), 100)
    Public Shared GPS_DestLongitudeRef As New PROPERTYKEY(New Guid("182C1EA6-7C1C-4083-AB4B-AC6C9F4ED128"), 100)
    Public Shared GPS_Differential As New PROPERTYKEY(New Guid("AAF4EE25-BD3B-4DD7-BFC4-47F77BB00F6D"), 100)
    ''' <summary>
    ''' GPS_DOP has Numerator and Denominator keys but no Ref key, unlike Altitude, Latitude,
    ''' Longitude, Speed, Track, ImgDirection and the Dest keys, which each have all three.
    ''' </summary>
    Public Shared GPS_DOP As New PROPERTYKEY(New Guid("0CF8FB02-1837-42F1-A697-A7017AA289B9"), 100)
    Public Shared GPS_DOPDenominator As New PROPERTYKEY(New Guid("A0BE94C5-50BA-487B-BD35-0654BE8881ED"), 100)
    Public Shared GPS_DOPNumerator As New PROPERTYKEY(New Guid("47166B16-364F-4AA0-9F31-E2AB3DF449C3"), 100)
    Public Shared GPS_ImgDirection As New PROPERTYKEY(New Guid("16473C91-D017-4ED9-BA4D-B6BAA55DBCF8"), 100)
    Public Shared GPS_ImgDirectionDenominator As New PROPERTYKEY(New Guid("10B24595-41A2-4E20-93C2-5761C1395F32"), 100)
    Public Shared GPS_ImgDirectionNumerator As New PROPERTYKEY(New Guid("DC5877C7-225F-45F7-BAC7-E81334B6130A"), 100)
    Public Shared GPS_ImgDirectionRef As New PROPERTYKEY(New Guid("A4AAA5B7-1AD0-445F-811A-0F8F6E67F6B5"), 100)
    Public Shared GPS_Latitude As New PROPERTYKEY(New Guid("8727CFFF-4868-4EC6-AD5B-81B98521D1AB"), 100)
    ''' <summary>
    ''' LatitudeDecimal and LongitudeDecimal are single keys with their own GUIDs and have no
    ''' Numerator, Denominator or Ref companions.
    ''' </summary>
    Public Shared GPS_LatitudeDecimal As New PROPERTYKEY(New Guid("0F55CDE2-4F49-450D-92C1-DCD16301B1B7"), 100)
    Public Shared GPS_LatitudeDenominator As New PROPERTYKEY(New Guid("16E634EE-2BFF-497B-BD8A-4341AD39EEB9"), 100)
    Public Shared GPS_LatitudeNumerator As New PROPERTYKEY(New Guid("7DDAAAD1-CCC8-41AE-B750-B2CB8031AEA2"), 100)
    Public Shared GPS_LatitudeRef As New PROPERTYKEY(New Guid("029C0252-5B86-46C7-ACA0-2769FFC8E3D4"), 100)
    Public Shared GPS_Longitude As New PROPERTYKEY(New Guid("C4C4DBB2-B593-466B-BBDA-D03D27D5E43A"), 100)
    Public Shared GPS_LongitudeDecimal As New PROPERTYKEY(New Guid("4679C1B5-844D-4590-BAF5-F322231F1B81"), 100)
    Public Shared GPS_LongitudeDenominator As New PROPERTYKEY(New Guid("BE6E176C-4534-4D2C-ACE5-31DEDAC1606B"), 100)
    Public Shared GPS_LongitudeNumerator As New PROPERTYKEY(New Guid("02B0F689-A914-4E45-821D-1DDA452ED2C4"), 100)
    Public Shared GPS_LongitudeRef As New PROPERTYKEY(New Guid("33DCF22B-28D5-464C-8035-1EE9EFD25278"), 100)
    Public Shared GPS_MapDatum As New PROPERTYKEY(New Guid("2CA2DAE6-EDDC-407D-BEF1-773942ABFA95"), 100)
    Public Shared GPS_MeasureMode As New PROPERTYKEY(New Guid("A015ED5D-AAEA-4D58-8A86-3C586920EA0B"), 100)
    Public Shared GPS_ProcessingMethod As New PROPERTYKEY(New Guid("59D49E61-840F-4AA9-A939-E2099B7F6399"), 100)
    Public Shared GPS_Satellites As New PROPERTYKEY(New Guid("467EE575-1F25-4557-AD4E-B8B58B0D9C15"), 100)
    Public Shared GPS_Speed As New PROPERTYKEY(New Guid("DA5D0862-6E76-4E1B-BABD-70021BD25494"), 100)
    Public Shared GPS_SpeedDenominator As New PROPERTYKEY(New Guid("7D122D5A-AE5E-4335-8841-D71E7CE72F53"), 100)
    Public Shared GPS_SpeedNumerator As New PROPERTYKEY(New Guid("ACC9CE3D-C213-4942-8B48-6D0820F21C6D"), 100)
    Public Shared GPS_SpeedRef As New PROPERTYKEY(New Guid("ECF7F4C9-544F-4D6D-9D98-8AD79ADAF453"), 100)
    Public Shared GPS_Status As New PROPERTYKEY(New Guid("125491F4-818F-46B2-91B5-D537753617B2"), 100)
    Public Shared GPS_Track As New PROPERTYKEY(New Guid("76C09943-7C33-49E3-9E7E-CDBA872CFADA"), 100)
    Public Shared GPS_TrackDenominator As New PROPERTYKEY(New Guid("C8D1920C-01F6-40C0-AC86-2F3A4AD00770"), 100)
    Public Shared GPS_TrackNumerator As New PROPERTYKEY(New Guid("702926F4-44A6-43E1-AE71-45627116893B"), 100)
    Public Shared GPS_TrackRef As New PROPERTYKEY(New Guid("35DBE6FE-44C3-4400-AAAE-D2C799C407E8"), 100)
    ''' <summary>
    ''' GPS_VersionID, MapDatum, MeasureMode, ProcessingMethod, Satellites, Differential,
    ''' AreaInformation and Date stand alone, each with its own GUID and 100 and no companion keys.
    ''' </summary>
    Public Shared GPS_VersionID As New PROPERTYKEY(New Guid("22704DA4-C6B2-4A99-8E56-F16DF8C92599"), 100)
    ''' <summary>
    ''' Under 5CBF2787 the table uses Link_TargetUrl 2, History_VisitCount 7, Link_Description 21
    ''' and Link_DateVisited 23. These four are under two prefixes and are listed apart from each
    ''' other.
    ''' </summary>
    Public Shared History_VisitCount As New PROPERTYKEY(New Guid("5CBF2787-48CF-4208-B90E-EE5E5D420294"), 7)
    ''' <summary>
    ''' 6444048F carries Image_HorizontalSize 3, Image_VerticalSize 4,
    ''' Image_HorizontalResolution 5, Image_VerticalResolution 6, Image_BitDepth 7,
    ''' Media_FrameCount 12 and Image_Dimensions 13.
    ''' </summary>
    Public Shared Image_BitDepth As New PROPERTYKEY(New Guid("6444048F-4C8B-11D1-8B70-080036B11A03"), 7)
    ''' <summary>
    ''' Image_ColorSpace (40961) and Image_Compression (259) sit under 14B81DA1, not under the
    ''' Image_ GUID 6444048F.
    ''' </summary>
    Public Shared Image_ColorSpace As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 40961)
    Public Shared Image_CompressedBitsPerPixel As New PROPERTYKEY(New Guid("364B6FA9-37AB-482A-BE2B-AE02F60D4318"), 100)
    Public Shared Image_CompressedBitsPerPixelDenominator As New PROPERTYKEY(New Guid("1F8844E1-24AD-4508-9DFD-5326A415CE02"), 100)
    Public Shared Image_CompressedBitsPerPixelNumerator As New PROPERTYKEY(New Guid("D21A7148-D32C-4624-8900-277210F79C0F"), 100)
    ''' <summary>
    ''' Image_Compression is 259 under 14B81DA1, and Devices_Status is also 259 but under D08DD4C0.
    ''' Equal numbers under different GUIDs name unrelated keys.
    ''' </summary>
    Public Shared Image_Compression As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 259)
    Public Shared Image_CompressionText As New PROPERTYKEY(New Guid("3F08E66F-2F44-4BB9-A682-AC35D2562322"), 100)
    Public Shared Image_Dimensions As New PROPERTYKEY(New Guid("6444048F-4C8B-11D1-8B70-080036B11A03"), 13)
    Public Shared Image_HorizontalResolution As New PROPERTYKEY(New Guid("6444048F-4C8B-11D1-8B70-080036B11A03"), 5)
    Public Shared Image_HorizontalSize As New PROPERTYKEY(New Guid("6444048F-4C8B-11D1-8B70-080036B11A03"), 3)
    Public Shared Image_ImageID As New PROPERTYKEY(New Guid("10DABE05-32AA-4C29-BF1A-63E2D220587F"), 100)
    ''' <summary>
    ''' Image_ResolutionUnit has its own GUID with 100, while Image_HorizontalResolution and
    ''' Image_VerticalResolution sit under 6444048F with 5 and 6.
    ''' </summary>
    Public Shared Image_ResolutionUnit As New PROPERTYKEY(New Guid("19B51FA6-1F92-4A5C-AB48-7DF0ABD67444"), 100)
    Public Shared Image_VerticalResolution As New PROPERTYKEY(New Guid("6444048F-4C8B-11D1-8B70-080036B11A03"), 6)
    Public Shared Image_VerticalSize As New PROPERTYKEY(New Guid("6444048F-4C8B-11D1-8B70-080036B11A03"), 4)
    Public Shared Journal_Contacts As New PROPERTYKEY(New Guid("DEA7C82C-1D89-4A66-9427-A4E3DEBABCB1"), 100)
    Public Shared Journal_EntryType As New PROPERTYKEY(New Guid("95BEB1FC-326D-4644-B396-CD3ED90E6DDF"), 100)
    ''' <summary>
    ''' These two share C9944A21 with the PropList_ keys but use 500 and 501, whereas the
    ''' similarly named PropList_ContentViewModeForBrowse and ForSearch use 13 and 14. Under
    ''' this GUID the table also uses 2 to 6, 8 to 11 and 17.
    ''' </summary>
    Public Shared LayoutPattern_ContentViewModeForBrowse As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 500)
    Public Shared LayoutPattern_ContentViewModeForSearch As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 501)
    ''' <summary>
    ''' History_SelectionCount and History_TargetUrlHostName share 1CE0D6BC with 8 and 9.
    ''' History_VisitCount is under 5CBF2787 instead.
    ''' </summary>
    Public Shared History_SelectionCount As New PROPERTYKEY(New Guid("1CE0D6BC-536C-4600-B0DD-7E0C66B350D5"), 8)
    Public Shared History_TargetUrlHostName As New PROPERTYKEY(New Guid("1CE0D6BC-536C-4600-B0DD-7E0C66B350D5"), 9)
    Public Shared Link_Arguments As New PROPERTYKEY(New Guid("436F2667-14E2-4FEB-B30A-146C53B5B674"), 100)
    ''' <summary>
    ''' Link_Comment (B9B4B3FC, 5) is a different key from Comment (F29F85E0, 6).
    ''' </summary>
    Public Shared Link_Comment As New PROPERTYKEY(New Guid("B9B4B3FC-2B51-4A42-B5D8-324146AFCF25"), 5)
    ''' <summary>
    ''' The Link_ keys use several GUIDs. B9B4B3FC holds TargetParsingPath 2, Status 3, Comment 5
    ''' and TargetSFGAOFlags 8. 8A2F99F9 holds FeedItemLocalId 2, TargetUrlHostName 5 and
    ''' TargetUrlPath 6. 5CBF2787 holds TargetUrl 2, Description 21 and DateVisited 23. Arguments,
    ''' TargetExtension and TargetSFGAOFlagsStrings each use other GUIDs.
    ''' </summary>
    Public Shared Link_DateVisited As New PROPERTYKEY(New Guid("5CBF2787-48CF-4208-B90E-EE5E5D420294"), 23)
    Public Shared Link_Description As New PROPERTYKEY(New Guid("5CBF2787-48CF-4208-B90E-EE5E5D420294"), 21)
    Public Shared Link_FeedItemLocalId As New PROPERTYKEY(New Guid("8A2F99F9-3C37-465D-A8D7-69777A246D0C"), 2)
    Public Shared Link_Status As New PROPERTYKEY(New Guid("B9B4B3FC-2B51-4A42-B5D8-324146AFCF25"), 3)
    Public Shared Link_TargetExtension As New PROPERTYKEY(New Guid("7A7D76F4-B630-4BD7-95FF-37CC51A975C9"), 2)
    Public Shared Link_TargetParsingPath As New PROPERTYKEY(New Guid("B9B4B3FC-2B51-4A42-B5D8-324146AFCF25"), 2)
    Public Shared Link_TargetSFGAOFlags As New PROPERTYKEY(New Guid("B9B4B3FC-2B51-4A42-B5D8-324146AFCF25"), 8)
    ''' <summary>
    ''' Link_TargetUrlHostName (8A2F99F9, 5) and History_TargetUrlHostName (1CE0D6BC, 9) are
    ''' different keys.
    ''' </summary>
    Public Shared Link_TargetUrlHostName As New PROPERTYKEY(New Guid("8A2F99F9-3C37-465D-A8D7-69777A246D0C"), 5)
    ''' <summary>
    ''' Link_TargetUrlPath (8A2F99F9, 6), Link_TargetUrl (5CBF2787, 2), Link_TargetParsingPath
    ''' (B9B4B3FC, 2) and ParsingPath (28636AA6, 30) are four keys.
    ''' </summary>
    Public Shared Link_TargetUrlPath As New PROPERTYKEY(New Guid("8A2F99F9-3C37-465D-A8D7-69777A246D0C"), 6)
    Public Shared Media_AuthorUrl As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 32)
    ''' <summary>
    ''' Not every Media_ key is under 64440492. AverageLevel, DateEncoded, DateReleased,
    ''' DlnaProfileID and SubscriptionContentId each have their own GUID with 100. Duration is under
    ''' 64440490, FrameCount under 6444048F, and SubTitle and Year under 56A3372E.
    ''' </summary>
    Public Shared Media_AverageLevel As New PROPERTYKEY(New Guid("09EDD5B6-B301-43C5-9990-D00302EFFD46"), 100)
    Public Shared Media_ClassPrimaryID As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 13)
    Public Shared Media_ClassSecondaryID As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 14)
    Public Shared Media_CollectionGroupID As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 24)
    Public Shared Media_CollectionID As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 25)
    Public Shared Media_ContentDistributor As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 18)
    ''' <summary>
    ''' Media_ContentID (64440492, 26), ContentId (FCEFF153, 132) and
    ''' Media_SubscriptionContentId (its own GUID) are three keys. Visual Basic ignores case, so
    ''' only the prefix keeps the first two names distinct.
    ''' </summary>
    Public Shared Media_ContentID As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 26)
    Public Shared Media_CreatorApplication As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 27)
    Public Shared Media_CreatorApplicationVersion As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 28)
    Public Shared Media_DateEncoded As New PROPERTYKEY(New Guid("2E4B640D-5019-46D8-8881-55414CC5CAA0"), 100)
    Public Shared Media_DateReleased As New PROPERTYKEY(New Guid("DE41CC29-6971-4290-B472-F59F2E2F31E2"), 100)
    Public Shared Media_DlnaProfileID As New PROPERTYKEY(New Guid("CFA31B45-525D-4998-BB44-3F7D81542FA4"), 100)
    ''' <summary>
    ''' Media_Duration lives under the audio GUID with 3, while Calendar_Duration has its own
    ''' GUID.
    ''' </summary>
    Public Shared Media_Duration As New PROPERTYKEY(New Guid("64440490-4C8B-11D1-8B70-080036B11A03"), 3)
    Public Shared Media_DVDID As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 15)
    Public Shared Media_EncodedBy As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 36)
    Public Shared Media_EncodingSettings As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 37)
    ''' <summary>
    ''' EpisodeNumber 100 and SeasonNumber 101 are numbers under the shared 64440492, not the
    ''' own-GUID-with-100 layout that other 100 entries use.
    ''' </summary>
    Public Shared Media_EpisodeNumber As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 100)
    ''' <summary>
    ''' Media_FrameCount sits under the image GUID 6444048F with 12, between Image_BitDepth 7 and
    ''' Image_Dimensions 13 in that GUID's numbering.
    ''' </summary>
    Public Shared Media_FrameCount As New PROPERTYKEY(New Guid("6444048F-4C8B-11D1-8B70-080036B11A03"), 12)
    Public Shared Media_MCDI As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 16)
    Public Shared Media_MetadataContentProvider As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 17)
    Public Shared Media_Producer As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 22)
    Public Shared Media_PromotionUrl As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 33)
    Public Shared Media_ProtectionType As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 38)
    Public Shared Media_ProviderRating As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 39)
    Public Shared Media_ProviderStyle As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 40)
    Public Shared Media_Publisher As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 30)
    Public Shared Media_SeasonNumber As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 101)
    Public Shared Media_SeriesName As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 42)
    Public Shared Media_SubscriptionContentId As New PROPERTYKEY(New Guid("9AEBAE7A-9644-487D-A92C-657585ED751A"), 100)
    ''' <summary>
    ''' Media_SubTitle and Media_Year use the music GUID 56A3372E. Under it the table uses 2, 4,
    ''' 5, 7, 11 to 13, 33 to 39 and 100.
    ''' </summary>
    Public Shared Media_SubTitle As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 38)
    ''' <summary>
    ''' The four thumbnail keys run LargePath 47, LargeUri 48, SmallPath 49 and SmallUri 50 under
    ''' 64440492.
    ''' </summary>
    Public Shared Media_ThumbnailLargePath As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 47)
    Public Shared Media_ThumbnailLargeUri As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 48)
    Public Shared Media_ThumbnailSmallPath As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 49)
    Public Shared Media_ThumbnailSmallUri As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 50)
    Public Shared Media_UniqueFileIdentifier As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 35)
    Public Shared Media_UserNoAutoInfo As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 41)
    Public Shared Media_UserWebUrl As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 34)
    Public Shared Media_Writer As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 23)
    Public Shared Media_Year As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 5)
    ''' <summary>
    ''' Message_AttachmentContents has its own GUID with 100, while Message_AttachmentNames is under
    ''' E3E0584C with 21.
    ''' </summary>
    Public Shared Message_AttachmentContents As New PROPERTYKEY(New Guid("3143BF7C-80A8-4854-8880-E2E40189BDD0"), 100)
    Public Shared Message_AttachmentNames As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 21)
    Public Shared Message_BccAddress As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 2)
    Public Shared Message_BccName As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 3)
    Public Shared Message_CcAddress As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 4)
    Public Shared Message_CcName As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 5)
    ''' <summary>
    ''' ConversationID and ConversationIndex share DC8F80BD with 100 and 101.
    ''' </summary>
    Public Shared Message_ConversationID As New PROPERTYKEY(New Guid("DC8F80BD-AF1E-4289-85B6-3DFC1B493992"), 100)
    Public Shared Message_ConversationIndex As New PROPERTYKEY(New Guid("DC8F80BD-AF1E-4289-85B6-3DFC1B493992"), 101)
    Public Shared Message_DateReceived As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 20)
    Public Shared Message_DateSent As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 19)
    Public Shared Message_Flags As New PROPERTYKEY(New Guid("A82D9EE7-CA67-4312-965E-226BCEA85023"), 100)
    ''' <summary>
    ''' FromAddress 13 and FromName 14 are under E3E0584C. SenderAddress and SenderName each have
    ''' their own GUID with 100 and are separate keys.
    ''' </summary>
    Public Shared Message_FromAddress As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 13)
    Public Shared Message_FromName As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 14)
    ''' <summary>
    ''' This shares 9C1FCF74 with Priority (5) and has nothing to do with the Message_ GUID
    ''' E3E0584C.
    ''' </summary>
    Public Shared Message_HasAttachments As New PROPERTYKEY(New Guid("9C1FCF74-2D97-41BA-B4AE-CB2E3661A6E4"), 8)
    Public Shared Message_IsFwdOrReply As New PROPERTYKEY(New Guid("9A9BC088-4F6D-469E-9919-E705412040F9"), 100)
    ''' <summary>
    ''' MessageClass has its own GUID but uses 103, not 100.
    ''' </summary>
    Public Shared Message_MessageClass As New PROPERTYKEY(New Guid("CD9ED458-08CE-418F-A70E-F912C7BB9C5C"), 103)
    Public Shared Message_Participants As New PROPERTYKEY(New Guid("1A9BA605-8E7C-4D11-AD7D-A50ADA18BA1B"), 2)
    Public Shared Message_ProofInProgress As New PROPERTYKEY(New Guid("9098F33C-9A7D-48A8-8DE5-2E1227A64E91"), 100)
    Public Shared Message_SenderAddress As New PROPERTYKEY(New Guid("0BE1C8E7-1981-4676-AE14-FDD78F05A6E7"), 100)
    Public Shared Message_SenderName As New PROPERTYKEY(New Guid("0DA41CFA-D224-4A18-AE2F-596158DB4B3A"), 100)
    ''' <summary>
    ''' Message_Store (E3E0584C, 15) and Search_Store (A06992B3, 100) are separate keys.
    ''' </summary>
    Public Shared Message_Store As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 15)
    ''' <summary>
    ''' Under E3E0584C each address key is followed by its name key: Bcc 2 and 3, Cc 4 and 5, From
    ''' 13 and 14, To 16 and 17. Adding 1 to an address number gives its name, but Message_Store at
    ''' 15 breaks the run between From and To.
    ''' </summary>
    Public Shared Message_ToAddress As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 16)
    Public Shared Message_ToDoFlags As New PROPERTYKEY(New Guid("1F856A9F-6900-4ABA-9505-2D5F1B4D66CB"), 100)
    Public Shared Message_ToDoTitle As New PROPERTYKEY(New Guid("BCCC8A3C-8CEF-42E5-9B1C-C69079398BC7"), 100)
    Public Shared Message_ToName As New PROPERTYKEY(New Guid("E3E0584C-B788-4A5A-BB20-7F5A44C9ACDD"), 17)
    Public Shared Music_AlbumArtist As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 13)
    ''' <summary>
    ''' The sort-override keys each have their own GUID, yet use 101 to 105 rather than 100:
    ''' AlbumTitle 101, Artist 102, AlbumArtist 103 and Composer 105. Music_DiscNumber also has
    ''' its own GUID with 104.
    ''' </summary>
    Public Shared Music_AlbumArtistSortOverride As New PROPERTYKEY(New Guid("F1FDB4AF-F78C-466C-BB05-56E92DB0B8EC"), 103)
    ''' <summary>
    ''' Music_AlbumID uses 100 under the shared 56A3372E. Supplemental_AlbumID (0C73B141, 2) is a
    ''' separate key.
    ''' </summary>
    Public Shared Music_AlbumID As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 100)
    Public Shared Music_AlbumTitle As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 4)
    Public Shared Music_AlbumTitleSortOverride As New PROPERTYKEY(New Guid("13EB7FFC-EC89-4346-B19D-CCC6F1784223"), 101)
    Public Shared Music_Artist As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 2)
    Public Shared Music_ArtistSortOverride As New PROPERTYKEY(New Guid("DEEB2DB5-0696-4CE0-94FE-A01F77A45FB5"), 102)
    Public Shared Music_BeatsPerMinute As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 35)
    ''' <summary>
    ''' Music_Composer (19) and Music_Period (31) are under 64440492, not the music GUID 56A3372E
    ''' that most Music_ keys use.
    ''' </summary>
    Public Shared Music_Composer As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 19)
    Public Shared Music_ComposerSortOverride As New PROPERTYKEY(New Guid("00BC20A3-BD48-4085-872C-A88D77F5097E"), 105)
    Public Shared Music_Conductor As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 36)
    Public Shared Music_ContentGroupDescription As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 33)
    Public Shared Music_DiscNumber As New PROPERTYKEY(New Guid("6AFE7437-9BCD-49C7-80FE-4A5C65FA5874"), 104)
    ''' <summary>
    ''' Music_DisplayArtist (FD122953, 100), Music_Artist (56A3372E, 2) and Music_AlbumArtist
    ''' (56A3372E, 13) are three keys.
    ''' </summary>
    Public Shared Music_DisplayArtist As New PROPERTYKEY(New Guid("FD122953-FA93-4EF7-92C3-04C946B2F7C8"), 100)
    Public Shared Music_Genre As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 11)
    Public Shared Music_InitialKey As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 34)
    Public Shared Music_IsCompilation As New PROPERTYKEY(New Guid("C449D5CB-9EA4-4809-82E8-AF9D59DED6D1"), 100)
    Public Shared Music_Lyrics As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 12)
    Public Shared Music_Mood As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 39)
    Public Shared Music_PartOfSet As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 37)
    Public Shared Music_Period As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 31)
    ''' <summary>
    ''' Music_SynchronizedLyrics has its own GUID with 100. Music_Lyrics is under 56A3372E with 12.
    ''' </summary>
    Public Shared Music_SynchronizedLyrics As New PROPERTYKEY(New Guid("6B223B6A-162E-4AA9-B39F-05D678FC6D77"), 100)
    Public Shared Music_TrackNumber As New PROPERTYKEY(New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6"), 7)
    ''' <summary>
    ''' Note_Color and Note_ColorText each have their own GUID with 100 and are unrelated to
    ''' FlagColor and FlagColorText.
    ''' </summary>
    Public Shared Note_Color As New PROPERTYKEY(New Guid("4776CAFA-BCE4-4CB1-A23E-265E76D8EB11"), 100)
    Public Shared Note_ColorText As New PROPERTYKEY(New Guid("46B4E8DE-CDB2-440D-885C-1658EB65B914"), 100)
    ''' <summary>
    ''' The Photo_ value keys sit under 14B81DA1 with large, irregular numbers. Their Numerator,
    ''' Denominator and Text companions each have their own GUID with 100.
    ''' </summary>
    Public Shared Photo_Aperture As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 37378)
    Public Shared Photo_ApertureDenominator As New PROPERTYKEY(New Guid("E1A9A38B-6685-46BD-875E-570DC7AD7320"), 100)
    Public Shared Photo_ApertureNumerator As New PROPERTYKEY(New Guid("0337ECEC-39FB-4581-A0BD-4C4CC51E9914"), 100)
    ''' <summary>
    ''' Photo_Brightness has Numerator and Denominator companions, yet the value key itself has its
    ''' own GUID 1A701BF6 with 100 rather than a number under 14B81DA1. Contrast, DigitalZoom,
    ''' ExposureIndex, GainControl, MaxAperture and several other Photo_ value keys do the same.
    ''' </summary>
    Public Shared Photo_Brightness As New PROPERTYKEY(New Guid("1A701BF6-478C-4361-83AB-3701BB053C58"), 100)
    Public Shared Photo_BrightnessDenominator As New PROPERTYKEY(New Guid("6EBE6946-2321-440A-90F0-C043EFD32476"), 100)
    Public Shared Photo_BrightnessNumerator As New PROPERTYKEY(New Guid("9E7D118F-B314-45A0-8CFB-D654B917C9E9"), 100)
    ''' <summary>
    ''' CameraManufacturer 271, CameraModel 272 and CameraSerialNumber 273 are consecutive under
    ''' 14B81DA1, and Photo_Orientation takes the next number, 274.
    ''' </summary>
    Public Shared Photo_CameraManufacturer As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 271)
    Public Shared Photo_CameraModel As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 272)
    Public Shared Photo_CameraSerialNumber As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 273)
    Public Shared Photo_Contrast As New PROPERTYKEY(New Guid("2A785BA9-8D23-4DED-82E6-60A350C86A10"), 100)
    Public Shared Photo_ContrastText As New PROPERTYKEY(New Guid("59DDE9F2-5253-40EA-9A8B-479E96C6249A"), 100)
    ''' <summary>
    ''' Photo_DateTaken (14B81DA1, 36867) and DateImported (14B81DA1, 18258) share a GUID but are
    ''' far apart in number.
    ''' </summary>
    Public Shared Photo_DateTaken As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 36867)
    Public Shared Photo_DigitalZoom As New PROPERTYKEY(New Guid("F85BF840-A925-4BC2-B0C4-8E36B598679E"), 100)
    Public Shared Photo_DigitalZoomDenominator As New PROPERTYKEY(New Guid("745BAF0E-E5C1-4CFB-8A1B-D031A0A52393"), 100)
    Public Shared Photo_DigitalZoomNumerator As New PROPERTYKEY(New Guid("16CBB924-6500-473B-A5BE-F1599BCBE413"), 100)
    ''' <summary>
    ''' Photo_Event is 18248 and DateImported is 18258 under 14B81DA1, only 10 apart.
    ''' </summary>
    Public Shared Photo_Event As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 18248)
    Public Shared Photo_EXIFVersion As New PROPERTYKEY(New Guid("D35F743A-EB2E-47F2-A286-844132CB1427"), 100)
    Public Shared Photo_ExposureBias As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 37380)
    Public Shared Photo_ExposureBiasDenominator As New PROPERTYKEY(New Guid("AB205E50-04B7-461C-A18C-2F233836E627"), 100)
    Public Shared Photo_ExposureBiasNumerator As New PROPERTYKEY(New Guid("738BF284-1D87-420B-92CF-5834BF6EF9ED"), 100)
    Public Shared Photo_ExposureIndex As New PROPERTYKEY(New Guid("967B5AF8-995A-46ED-9E11-35B3C5B9782D"), 100)
    Public Shared Photo_ExposureIndexDenominator As New PROPERTYKEY(New Guid("93112F89-C28B-492F-8A9D-4BE2062CEE8A"), 100)
    Public Shared Photo_ExposureIndexNumerator As New PROPERTYKEY(New Guid("CDEDCF30-8919-44DF-8F4C-4EB2FFDB8D89"), 100)
    Public Shared Photo_ExposureProgram As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 34850)
    Public Shared Photo_ExposureProgramText As New PROPERTYKEY(New Guid("FEC690B7-5F30-4646-AE47-4CAAFBA884A3"), 100)
    ''' <summary>
    ''' Photo_ExposureTime is 33434 and Photo_FNumber is 33437 under 14B81DA1, so 33435 and 33436
    ''' are unused between them in this table.
    ''' </summary>
    Public Shared Photo_ExposureTime As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 33434)
    Public Shared Photo_ExposureTimeDenominator As New PROPERTYKEY(New Guid("55E98597-AD16-42E0-B624-21599A199838"), 100)
    Public Shared Photo_ExposureTimeNumerator As New PROPERTYKEY(New Guid("257E44E2-9031-4323-AC38-85C552871B2E"), 100)
    ''' <summary>
    ''' Under 14B81DA1, 37377 to 37386 hold ShutterSpeed, Aperture, ExposureBias, SubjectDistance,
    ''' MeteringMode, LightSource, Flash and FocalLength. 37379 and 37381 are the two unused numbers
    ''' in that run.
    ''' </summary>
    Public Shared Photo_Flash As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 37385)
    Public Shared Photo_FlashEnergy As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 41483)
    Public Shared Photo_FlashEnergyDenominator As New PROPERTYKEY(New Guid("D7B61C70-6323-49CD-A5FC-C84277162C97"), 100)
    Public Shared Photo_FlashEnergyNumerator As New PROPERTYKEY(New Guid("FCAD3D3D-0858-400F-AAA3-2F66CCE2A6BC"), 100)
    ''' <summary>
    ''' FlashManufacturer and FlashModel have their own GUIDs with 100, while CameraManufacturer and
    ''' CameraModel sit under 14B81DA1 with 271 and 272.
    ''' </summary>
    Public Shared Photo_FlashManufacturer As New PROPERTYKEY(New Guid("AABAF6C9-E0C5-4719-8585-57B103E584FE"), 100)
    Public Shared Photo_FlashModel As New PROPERTYKEY(New Guid("FE83BB35-4D1A-42E2-916B-06F3E1AF719E"), 100)
    Public Shared Photo_FlashText As New PROPERTYKEY(New Guid("6B8B68F6-200B-47EA-8D25-D8050F57339F"), 100)
    Public Shared Photo_FNumber As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 33437)
    Public Shared Photo_FNumberDenominator As New PROPERTYKEY(New Guid("E92A2496-223B-4463-A4E3-30EABBA79D80"), 100)
    Public Shared Photo_FNumberNumerator As New PROPERTYKEY(New Guid("1B97738A-FDFC-462F-9D93-1957E08BE90C"), 100)
    Public Shared Photo_FocalLength As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 37386)
    Public Shared Photo_FocalLengthDenominator As New PROPERTYKEY(New Guid("305BC615-DCA1-44A5-9FD4-10C0BA79412E"), 100)
    ''' <summary>
    ''' FocalLengthInFilm has its own GUID with 100 and, unlike FocalLength, no Numerator or
    ''' Denominator keys.
    ''' </summary>
    Public Shared Photo_FocalLengthInFilm As New PROPERTYKEY(New Guid("A0E74609-B84D-4F49-B860-462BD9971F98"), 100)
    Public Shared Photo_FocalLengthNumerator As New PROPERTYKEY(New Guid("776B6B3B-1E3D-4B0C-9A0E-8FBAF2A8492A"), 100)
    ''' <summary>
    ''' The FocalPlane X and Y keys, and their Numerator and Denominator companions, each have their
    ''' own GUID with 100. None of the six is under 14B81DA1.
    ''' </summary>
    Public Shared Photo_FocalPlaneXResolution As New PROPERTYKEY(New Guid("CFC08D97-C6F7-4484-89DD-EBEF4356FE76"), 100)
    Public Shared Photo_FocalPlaneXResolutionDenominator As New PROPERTYKEY(New Guid("0933F3F5-4786-4F46-A8E8-D64DD37FA521"), 100)
    Public Shared Photo_FocalPlaneXResolutionNumerator As New PROPERTYKEY(New Guid("DCCB10AF-B4E2-4B88-95F9-031B4D5AB490"), 100)
    Public Shared Photo_FocalPlaneYResolution As New PROPERTYKEY(New Guid("4FFFE4D0-914F-4AC4-8D6F-C9C61DE169B1"), 100)
    Public Shared Photo_FocalPlaneYResolutionDenominator As New PROPERTYKEY(New Guid("1D6179A6-A876-4031-B013-3347B2B64DC8"), 100)
    Public Shared Photo_FocalPlaneYResolutionNumerator As New PROPERTYKEY(New Guid("A2E541C5-4440-4BA8-867E-75CFC06828CD"), 100)
    ''' <summary>
    ''' GainControl, its Numerator, its Denominator and its Text key are four keys, each with its
    ''' own GUID and 100.
    ''' </summary>
    Public Shared Photo_GainControl As New PROPERTYKEY(New Guid("FA304789-00C7-4D80-904A-1E4DCC7265AA"), 100)
    Public Shared Photo_GainControlDenominator As New PROPERTYKEY(New Guid("42864DFD-9DA4-4F77-BDED-4AAD7B256735"), 100)
    Public Shared Photo_GainControlNumerator As New PROPERTYKEY(New Guid("8E8ECF7C-B7B8-4EB8-A63F-0EE715C96F9E"), 100)
    Public Shared Photo_GainControlText As New PROPERTYKEY(New Guid("C06238B2-0BF9-4279-A723-25856715CB9D"), 100)
    ''' <summary>
    ''' Photo_ISOSpeed is 34855 and Photo_ExposureProgram is 34850 under 14B81DA1.
    ''' </summary>
    Public Shared Photo_ISOSpeed As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 34855)
    Public Shared Photo_LensManufacturer As New PROPERTYKEY(New Guid("E6DDCAF7-29C5-4F0A-9A68-D19412EC7090"), 100)
    Public Shared Photo_LensModel As New PROPERTYKEY(New Guid("E1277516-2B5F-4869-89B1-2E585BD38B7A"), 100)
    Public Shared Photo_LightSource As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 37384)
    Public Shared Photo_MakerNote As New PROPERTYKEY(New Guid("FA303353-B659-4052-85E9-BCAC79549B84"), 100)
    Public Shared Photo_MakerNoteOffset As New PROPERTYKEY(New Guid("813F4124-34E6-4D17-AB3E-6B1F3C2247A1"), 100)
    ''' <summary>
    ''' Photo_MaxAperture has its own GUID with 100, while Photo_Aperture is under 14B81DA1 with
    ''' 37378.
    ''' </summary>
    Public Shared Photo_MaxAperture As New PROPERTYKEY(New Guid("08F6D7C2-E3F2-44FC-AF1E-5AA5C81A2D3E"), 100)
    Public Shared Photo_MaxApertureDenominator As New PROPERTYKEY(New Guid("C77724D4-601F-46C5-9B89-C53F93BCEB77"), 100)
    Public Shared Photo_MaxApertureNumerator As New PROPERTYKEY(New Guid("C107E191-A459-44C5-9AE6-B952AD4B906D"), 100)
    Public Shared Photo_MeteringMode As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 37383)
    Public Shared Photo_MeteringModeText As New PROPERTYKEY(New Guid("F628FD8C-7BA8-465A-A65B-C5AA79263A9E"), 100)
    ''' <summary>
    ''' Photo_Orientation (14B81DA1, 274) and Video_Orientation (64440491, 99) are different
    ''' keys.
    ''' </summary>
    Public Shared Photo_Orientation As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 274)
    Public Shared Photo_OrientationText As New PROPERTYKEY(New Guid("A9EA193C-C511-498A-A06B-58E2776DCC28"), 100)
    Public Shared Photo_PeopleNames As New PROPERTYKEY(New Guid("E8309B6E-084C-49B4-B1FC-90A80331B638"), 100)
    Public Shared Photo_PhotometricInterpretation As New PROPERTYKEY(New Guid("341796F1-1DF9-4B1C-A564-91BDEFA43877"), 100)
    Public Shared Photo_PhotometricInterpretationText As New PROPERTYKEY(New Guid("821437D6-9EAB-4765-A589-3B1CBBD22A61"), 100)
    ''' <summary>
    ''' Photo_ProgramMode (6D217F6D, 100) and Photo_ExposureProgram (14B81DA1, 34850) are separate
    ''' keys, each with its own Text key.
    ''' </summary>
    Public Shared Photo_ProgramMode As New PROPERTYKEY(New Guid("6D217F6D-3F6A-4825-B470-5F03CA2FBE9B"), 100)
    Public Shared Photo_ProgramModeText As New PROPERTYKEY(New Guid("7FE3AA27-2648-42F3-89B0-454E5CB150C3"), 100)
    Public Shared Photo_RelatedSoundFile As New PROPERTYKEY(New Guid("318A6B45-087F-4DC2-B8CC-05359551FC9E"), 100)
    ''' <summary>
    ''' Saturation, Sharpness and Contrast each come as a value key and a Text key, all six with
    ''' their own GUIDs and 100.
    ''' </summary>
    Public Shared Photo_Saturation As New PROPERTYKEY(New Guid("49237325-A95A-4F67-B211-816B2D45D2E0"), 100)
    Public Shared Photo_SaturationText As New PROPERTYKEY(New Guid("61478C08-B600-4A84-BBE4-E99C45F0A072"), 100)
    Public Shared Photo_Sharpness As New PROPERTYKEY(New Guid("FC6976DB-8349-4970-AE97-B3C5316A08F0"), 100)
    Public Shared Photo_SharpnessText As New PROPERTYKEY(New Guid("51EC3F47-DD50-421D-8769-334F50424B1E"), 100)
    Public Shared Photo_ShutterSpeed As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 37377)
    Public Shared Photo_ShutterSpeedDenominator As New PROPERTYKEY(New Guid("E13D8975-81C7-4948-AE3F-37CAE11E8FF7"), 100)
    Public Shared Photo_ShutterSpeedNumerator As New PROPERTYKEY(New Guid("16EA4042-D6F4-4BCA-8349-7C78D30FB333"), 100)
    Public Shared Photo_SubjectDistance As New PROPERTYKEY(New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99"), 37382)
    Public Shared Photo_SubjectDistanceDenominator As New PROPERTYKEY(New Guid("0C840A88-B043-466D-9766-D4B26DA3FA77"), 100)
    Public Shared Photo_SubjectDistanceNumerator As New PROPERTYKEY(New Guid("8AF4961C-F526-43E5-AA81-DB768219178D"), 100)
    Public Shared Photo_TagViewAggregate As New PROPERTYKEY(New Guid("B812F15D-C2D8-4BBF-BACD-79744346113F"), 100)
    ''' <summary>
    ''' Photo_TranscodedForSync has its own GUID, while Video_TranscodedForSync is under
    ''' 64440491 with 46.
    ''' </summary>
    Public Shared Photo_TranscodedForSync As New PROPERTYKEY(New Guid("9A8EBB75-6458-4E82-BACB-35C0095B03BB"), 100)
    ''' <summary>
    ''' Photo_WhiteBalance (EE3D3D8A, 100) is separate from Photo_LightSource (14B81DA1, 37384).
    ''' </summary>
    Public Shared Photo_WhiteBalance As New PROPERTYKEY(New Guid("EE3D3D8A-5381-4CFA-B13B-AAF66B5F4EC9"), 100)
    Public Shared Photo_WhiteBalanceText As New PROPERTYKEY(New Guid("6336B95E-C7A7-426D-86FD-7AE3D39C84B4"), 100)
    ''' <summary>
    ''' Each PropGroup_ key has its own GUID with 100.
    ''' </summary>
    Public Shared PropGroup_Advanced As New PROPERTYKEY(New Guid("900A403B-097B-4B95-8AE2-071FDAEEB118"), 100)
    ''' <summary>
    ''' The PropGroup_ keys share no GUID with the keys of the same topic. PropGroup_Audio is not
    ''' under 64440490, and PropGroup_GPS is not related to any GPS_ key.
    ''' </summary>
    Public Shared PropGroup_Audio As New PROPERTYKEY(New Guid("2804D469-788F-48AA-8570-71B9C187E138"), 100)
    Public Shared PropGroup_Calendar As New PROPERTYKEY(New Guid("9973D2B5-BFD8-438A-BA94-5349B293181A"), 100)
    Public Shared PropGroup_Camera As New PROPERTYKEY(New Guid("DE00DE32-547E-4981-AD4B-542F2E9007D8"), 100)
    Public Shared PropGroup_Contact As New PROPERTYKEY(New Guid("DF975FD3-250A-4004-858F-34E29A3E37AA"), 100)
    Public Shared PropGroup_Content As New PROPERTYKEY(New Guid("D0DAB0BA-368A-4050-A882-6C010FD19A4F"), 100)
    Public Shared PropGroup_Description As New PROPERTYKEY(New Guid("8969B275-9475-4E00-A887-FF93B8B41E44"), 100)
    Public Shared PropGroup_FileSystem As New PROPERTYKEY(New Guid("E3A7D2C1-80FC-4B40-8F34-30EA111BDC2E"), 100)
    Public Shared PropGroup_General As New PROPERTYKEY(New Guid("CC301630-B192-4C22-B372-9F4C6D338E07"), 100)
    Public Shared PropGroup_GPS As New PROPERTYKEY(New Guid("F3713ADA-90E3-4E11-AAE5-FDC17685B9BE"), 100)
    Public Shared PropGroup_Image As New PROPERTYKEY(New Guid("E3690A87-0FA8-4A2A-9A9F-FCE8827055AC"), 100)
    Public Shared PropGroup_Media As New PROPERTYKEY(New Guid("61872CF7-6B5E-4B4B-AC2D-59DA84459248"), 100)
    Public Shared PropGroup_MediaAdvanced As New PROPERTYKEY(New Guid("8859A284-DE7E-4642-99BA-D431D044B1EC"), 100)
    Public Shared PropGroup_Message As New PROPERTYKEY(New Guid("7FD7259D-16B4-4135-9F97-7C96ECD2FA9E"), 100)
    Public Shared PropGroup_Music As New PROPERTYKEY(New Guid("68DD6094-7216-40F1-A029-43FE7127043F"), 100)
    Public Shared PropGroup_Origin As New PROPERTYKEY(New Guid("2598D2FB-5569-4367-95DF-5CD3A177E1A5"), 100)
    Public Shared PropGroup_PhotoAdvanced As New PROPERTYKEY(New Guid("0CB2BF5A-9EE7-4A86-8222-F01E07FDADAF"), 100)
    Public Shared PropGroup_RecordedTV As New PROPERTYKEY(New Guid("E7B33238-6584-4170-A5C0-AC25EFD9DA56"), 100)
    Public Shared PropGroup_Video As New PROPERTYKEY(New Guid("BEBE0920-7671-4C54-A3EB-49FDDFC191EE"), 100)
    ''' <summary>
    ''' InfoTipText sits under the PropList_ GUID C9944A21 with 17 but has no prefix.
    ''' PropList_InfoTip is a different key with 4.
    ''' </summary>
    Public Shared InfoTipText As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 17)
    ''' <summary>
    ''' Under C9944A21 the numbers 7, 12, 15 and 16 are unused between 2 and 17 in this table.
    ''' </summary>
    Public Shared PropList_ConflictPrompt As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 11)
    Public Shared PropList_ContentViewModeForBrowse As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 13)
    Public Shared PropList_ContentViewModeForSearch As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 14)
    Public Shared PropList_ExtendedTileInfo As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 9)
    Public Shared PropList_FileOperationPrompt As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 10)
    Public Shared PropList_FullDetails As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 2)
    Public Shared PropList_InfoTip As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 4)
    ''' <summary>
    ''' PropList_NonPersonal and PropList_XPDetailsPanel do not use C9944A21. Each has its own
    ''' GUID, with 100 and 0.
    ''' </summary>
    Public Shared PropList_NonPersonal As New PROPERTYKEY(New Guid("49D1091F-082E-493F-B23F-D2308AA9668C"), 100)
    Public Shared PropList_PreviewDetails As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 8)
    Public Shared PropList_PreviewTitle As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 6)
    Public Shared PropList_QuickTip As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 5)
    Public Shared PropList_TileInfo As New PROPERTYKEY(New Guid("C9944A21-A406-48FE-8225-AEC7E24C211B"), 3)
    ''' <summary>
    ''' PropList_XPDetailsPanel uses 0 under its own GUID, while PropList_NonPersonal uses 100.
    ''' </summary>
    Public Shared PropList_XPDetailsPanel As New PROPERTYKEY(New Guid("F2275480-F782-4291-BD94-F13693513AEC"), 0)
    ''' <summary>
    ''' RecordedTV_ keys under 6D748DE2 use 2 to 5, 7 and 12 to 18. NetworkAffiliation,
    ''' OriginalBroadcastDate, RecordingTime and StationName each have their own GUID with 100.
    ''' </summary>
    Public Shared RecordedTV_ChannelNumber As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 7)
    Public Shared RecordedTV_Credits As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 4)
    Public Shared RecordedTV_DateContentExpires As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 15)
    Public Shared RecordedTV_EpisodeName As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 2)
    Public Shared RecordedTV_IsATSCContent As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 16)
    Public Shared RecordedTV_IsClosedCaptioningAvailable As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 12)
    Public Shared RecordedTV_IsDTVContent As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 17)
    Public Shared RecordedTV_IsHDContent As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 18)
    Public Shared RecordedTV_IsRepeatBroadcast As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 13)
    Public Shared RecordedTV_IsSAP As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 14)
    Public Shared RecordedTV_NetworkAffiliation As New PROPERTYKEY(New Guid("2C53C813-FB63-4E22-A1AB-0B331CA1E273"), 100)
    Public Shared RecordedTV_OriginalBroadcastDate As New PROPERTYKEY(New Guid("4684FE97-8765-4842-9C13-F006447B178C"), 100)
    Public Shared RecordedTV_ProgramDescription As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 3)
    Public Shared RecordedTV_RecordingTime As New PROPERTYKEY(New Guid("A5477F61-7A82-4ECA-9DDE-98B69B2479B3"), 100)
    ''' <summary>
    ''' RecordedTV_StationCallSign (6D748DE2, 5) and RecordedTV_StationName (1B5439E7, 100) follow
    ''' different layouts.
    ''' </summary>
    Public Shared RecordedTV_StationCallSign As New PROPERTYKEY(New Guid("6D748DE2-8D38-4CC3-AC60-F009B057C557"), 5)
    Public Shared RecordedTV_StationName As New PROPERTYKEY(New Guid("1B5439E7-EBA1-4AF8-BDD7-7AF1D4549493"), 100)
    ''' <summary>
    ''' Search_ keys span several GUIDs. 560C36C0 holds 2 to 4 and 0B63E343 holds 2, 12, 23 and
    ''' 24. Search_Contents uses B725F130 with 19, Search_GatherTime uses 0B63E350 with 8, and
    ''' Rank, HitCount, EntryID and QueryPropertyHits use 49691C90.
    ''' </summary>
    Public Shared Search_AutoSummary As New PROPERTYKEY(New Guid("560C36C0-503A-11CF-BAA1-00004C752A9A"), 2)
    ''' <summary>
    ''' Search_ContainerHash, Search_ExtendedProperties and Search_Store each have their own GUID
    ''' with 100.
    ''' </summary>
    Public Shared Search_ContainerHash As New PROPERTYKEY(New Guid("BCEEE283-35DF-4D53-826A-F36A3EEFC6BE"), 100)
    Public Shared Search_Contents As New PROPERTYKEY(New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC"), 19)
    Public Shared Search_EntryID As New PROPERTYKEY(New Guid("49691C90-7E17-101A-A91C-08002B2ECDA9"), 5)
    Public Shared Search_ExtendedProperties As New PROPERTYKEY(New Guid("7B03B546-FA4F-4A52-A2FE-03D5311E5865"), 100)
    Public Shared Search_GatherTime As New PROPERTYKEY(New Guid("0B63E350-9CCC-11D0-BCDB-00805FCCCE04"), 8)
    Public Shared Search_HitCount As New PROPERTYKEY(New Guid("49691C90-7E17-101A-A91C-08002B2ECDA9"), 4)
    ''' <summary>
    ''' IsClosedDirectory 23 and IsFullyContained 24 are adjacent under 0B63E343.
    ''' </summary>
    Public Shared Search_IsClosedDirectory As New PROPERTYKEY(New Guid("0B63E343-9CCC-11D0-BCDB-00805FCCCE04"), 23)
    Public Shared Search_IsFullyContained As New PROPERTYKEY(New Guid("0B63E343-9CCC-11D0-BCDB-00805FCCCE04"), 24)
    Public Shared Search_QueryFocusedSummary As New PROPERTYKEY(New Guid("560C36C0-503A-11CF-BAA1-00004C752A9A"), 3)
    Public Shared Search_QueryFocusedSummaryWithFallback As New PROPERTYKEY(New Guid("560C36C0-503A-11CF-BAA1-00004C752A9A"), 4)
    Public Shared Search_QueryPropertyHits As New PROPERTYKEY(New Guid("49691C90-7E17-101A-A91C-08002B2ECDA9"), 21)
    Public Shared Search_Rank As New PROPERTYKEY(New Guid("49691C90-7E17-101A-A91C-08002B2ECDA9"), 3)
    Public Shared Search_Store As New PROPERTYKEY(New Guid("A06992B3-8CAF-4ED7-A547-B259E32AC9FC"), 100)
    ''' <summary>
    ''' UrlToIndex is 2 and UrlToIndexWithModificationTime is 12 under 0B63E343, so the longer name
    ''' is not the next number.
    ''' </summary>
    Public Shared Search_UrlToIndex As New PROPERTYKEY(New Guid("0B63E343-9CCC-11D0-BCDB-00805FCCCE04"), 2)
    Public Shared Search_UrlToIndexWithModificationTime As New PROPERTYKEY(New Guid("0B63E343-9CCC-11D0-BCDB-00805FCCCE04"), 12)
    ''' <summary>
    ''' The Supplemental keys share 0C73B141 and use 2 to 7.
    ''' </summary>
    Public Shared Supplemental_Album As New PROPERTYKEY(New Guid("0C73B141-39D6-4653-A683-CAB291EAF95B"), 6)
    ''' <summary>
    ''' Supplemental_AlbumID (0C73B141, 2) and Supplemental_Album (0C73B141, 6) differ from
    ''' Music_AlbumID (56A3372E, 100) and Music_AlbumTitle (56A3372E, 4).
    ''' </summary>
    Public Shared Supplemental_AlbumID As New PROPERTYKEY(New Guid("0C73B141-39D6-4653-A683-CAB291EAF95B"), 2)
    Public Shared Supplemental_Location As New PROPERTYKEY(New Guid("0C73B141-39D6-4653-A683-CAB291EAF95B"), 5)
    ''' <summary>
    ''' Supplemental_Person (0C73B141, 7) and Photo_PeopleNames (E8309B6E, 100) are separate keys.
    ''' </summary>
    Public Shared Supplemental_Person As New PROPERTYKEY(New Guid("0C73B141-39D6-4653-A683-CAB291EAF95B"), 7)
    Public Shared Supplemental_ResourceId As New PROPERTYKEY(New Guid("0C73B141-39D6-4653-A683-CAB291EAF95B"), 3)
    Public Shared Supplemental_Tag As New PROPERTYKEY(New Guid("0C73B141-39D6-4653-A683-CAB291EAF95B"), 4)
    ''' <summary>
    ''' The unprefixed and prefixed keys from here on are not in name order with the rest of the
    ''' file. That is harmless because no initializer depends on the position of another.
    ''' </summary>
    Public Shared DescriptionID As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 2)
    ''' <summary>
    ''' InternalName takes 5 under 0CEF7D53, between FileVersion 4 and OriginalFileName 6, though it
    ''' is listed far from both.
    ''' </summary>
    Public Shared InternalName As New PROPERTYKEY(New Guid("0CEF7D53-FA64-11D1-A203-0000F81FEDEE"), 5)
    Public Shared LibraryLocationsCount As New PROPERTYKEY(New Guid("908696C7-8F87-44F2-80ED-A8C1C6894575"), 2)
    ''' <summary>
    ''' Link_TargetSFGAOFlagsStrings (D6942081, 3) and Shell_SFGAOFlagsStrings (D6942081, 2) share a
    ''' GUID despite their different prefixes.
    ''' </summary>
    Public Shared Link_TargetSFGAOFlagsStrings As New PROPERTYKEY(New Guid("D6942081-D53B-443D-AD47-5E059D9CD27A"), 3)
    ''' <summary>
    ''' Link_TargetUrl is 2 under 5CBF2787, the same GUID as History_VisitCount, Link_Description
    ''' and Link_DateVisited.
    ''' </summary>
    Public Shared Link_TargetUrl As New PROPERTYKEY(New Guid("5CBF2787-48CF-4208-B90E-EE5E5D420294"), 2)
    ''' <summary>
    ''' NamespaceCLSID is 6 under 28636AA6, directly after ComputerName at 5.
    ''' </summary>
    Public Shared NamespaceCLSID As New PROPERTYKEY(New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0"), 6)
    ''' <summary>
    ''' Three SFGAO keys exist: SFGAOFlags (28636AA6, 25), this one (D6942081, 2) and
    ''' Link_TargetSFGAOFlags (B9B4B3FC, 8).
    ''' </summary>
    Public Shared Shell_SFGAOFlagsStrings As New PROPERTYKEY(New Guid("D6942081-D53B-443D-AD47-5E059D9CD27A"), 2)
    ''' <summary>
    ''' The status bar keys share 26DC287C, with the selected count on 3 and the view count on
    ''' 2.
    ''' </summary>
    Public Shared StatusBarSelectedItemCount As New PROPERTYKEY(New Guid("26DC287C-6E3D-4BD3-B2B0-6A26BA2E346D"), 3)
    Public Shared StatusBarViewItemCount As New PROPERTYKEY(New Guid("26DC287C-6E3D-4BD3-B2B0-6A26BA2E346D"), 2)
    ''' <summary>
    ''' The AppUserModel keys share 9F4C2855 and use 2 to 6, 8, 9, 11, 12, 26 and 31. A new key
    ''' under this GUID has to avoid those numbers.
    ''' </summary>
    Public Shared AppUserModel_ExcludeFromShowInNewInstall As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 8)
    ''' <summary>
    ''' Under 9F4C2855 the unused numbers are 7, 10, 13 to 25 and 27 to 30, so a new AppUserModel
    ''' key has to take one of those or go above 31.
    ''' </summary>
    Public Shared AppUserModel_ID As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 5)
    Public Shared AppUserModel_IsDestListSeparator As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 6)
    Public Shared AppUserModel_IsDualMode As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 11)
    Public Shared AppUserModel_PreventPinning As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 9)
    Public Shared AppUserModel_RelaunchCommand As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 2)
    Public Shared AppUserModel_RelaunchDisplayNameResource As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 4)
    Public Shared AppUserModel_RelaunchIconResource As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 3)
    Public Shared AppUserModel_StartPinOption As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 12)
    Public Shared AppUserModel_ToastActivatorCLSID As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 26)
    Public Shared AppUserModel_VisualElementsManifestHintPath As New PROPERTYKEY(New Guid("9F4C2855-9F79-4B39-A8D0-E1D42DE1D5F3"), 31)
    Public Shared EdgeGesture_DisableTouchWhenFullscreen As New PROPERTYKEY(New Guid("32CE38B2-2C9A-41B1-9BC5-B3784394AA44"), 2)
    ''' <summary>
    ''' Software_DateLastUsed has its own GUID with 16, and Software_ProductName is under 0CEF7D53
    ''' with 7, so the two Software_ keys share nothing but the prefix.
    ''' </summary>
    Public Shared Software_DateLastUsed As New PROPERTYKEY(New Guid("841E4F90-FF59-4D16-8947-E81BBFFAB36D"), 16)
    Public Shared Software_ProductName As New PROPERTYKEY(New Guid("0CEF7D53-FA64-11D1-A203-0000F81FEDEE"), 7)
    ''' <summary>
    ''' Sync_ keys use two GUIDs. 7BD5533E holds 2, 3, 6, 8 to 10, 13, 23 and 24. CE50C159 holds
    ''' HandlerName 2, ItemName 3, ConflictDescription 4, ConflictFirstLocation 6 and
    ''' ConflictSecondLocation 7.
    ''' </summary>
    Public Shared Sync_Comments As New PROPERTYKEY(New Guid("7BD5533E-AF15-44DB-B8C8-BD6624E1D032"), 13)
    Public Shared Sync_ConflictDescription As New PROPERTYKEY(New Guid("CE50C159-2FB8-41FD-BE68-D3E042E274BC"), 4)
    Public Shared Sync_ConflictFirstLocation As New PROPERTYKEY(New Guid("CE50C159-2FB8-41FD-BE68-D3E042E274BC"), 6)
    Public Shared Sync_ConflictSecondLocation As New PROPERTYKEY(New Guid("CE50C159-2FB8-41FD-BE68-D3E042E274BC"), 7)
    Public Shared Sync_HandlerCollectionID As New PROPERTYKEY(New Guid("7BD5533E-AF15-44DB-B8C8-BD6624E1D032"), 2)
    ''' <summary>
    ''' ID and Name pairs split across the Sync_ GUIDs. Sync_HandlerID (7BD5533E, 3) and
    ''' Sync_HandlerName (CE50C159, 2) use different GUIDs, as do Sync_ItemID (7BD5533E, 6) and
    ''' Sync_ItemName (CE50C159, 3).
    ''' </summary>
    Public Shared Sync_HandlerID As New PROPERTYKEY(New Guid("7BD5533E-AF15-44DB-B8C8-BD6624E1D032"), 3)
    Public Shared Sync_HandlerName As New PROPERTYKEY(New Guid("CE50C159-2FB8-41FD-BE68-D3E042E274BC"), 2)
    Public Shared Sync_HandlerType As New PROPERTYKEY(New Guid("7BD5533E-AF15-44DB-B8C8-BD6624E1D032"), 8)
    Public Shared Sync_HandlerTypeLabel As New PROPERTYKEY(New Guid("7BD5533E-AF15-44DB-B8C8-BD6624E1D032"), 9)
    Public Shared Sync_ItemID As New PROPERTYKEY(New Guid("7BD5533E-AF15-44DB-B8C8-BD6624E1D032"), 6)
    Public Shared Sync_ItemName As New PROPERTYKEY(New Guid("CE50C159-2FB8-41FD-BE68-D3E042E274BC"), 3)
    Public Shared Sync_ProgressPercentage As New PROPERTYKEY(New Guid("7BD5533E-AF15-44DB-B8C8-BD6624E1D032"), 23)
    Public Shared Sync_State As New PROPERTYKEY(New Guid("7BD5533E-AF15-44DB-B8C8-BD6624E1D032"), 24)
    ''' <summary>
    ''' Sync_Status (7BD5533E, 10) and Sync_State (7BD5533E, 24) are separate keys.
    ''' </summary>
    Public Shared Sync_Status As New PROPERTYKEY(New Guid("7BD5533E-AF15-44DB-B8C8-BD6624E1D032"), 10)
    ''' <summary>
    ''' The three Task_ keys each have their own GUID with 100.
    ''' </summary>
    Public Shared Task_BillingInformation As New PROPERTYKEY(New Guid("D37D52C6-261C-4303-82B3-08B926AC6F12"), 100)
    Public Shared Task_CompletionStatus As New PROPERTYKEY(New Guid("084D8A0A-E6D5-40DE-BF1F-C8820E7C877C"), 100)
    Public Shared Task_Owner As New PROPERTYKEY(New Guid("08C7CC5F-60F2-4494-AD75-55E3E0B5ADD0"), 100)
    ''' <summary>
    ''' 64440491 carries StreamName 2, FrameWidth 3, FrameHeight 4, FrameRate 6, EncodingBitrate
    ''' 8, SampleSize 9, Compression 10, StreamNumber 11, HorizontalAspectRatio 42, TotalBitrate
    ''' 43, FourCC 44, VerticalAspectRatio 45, TranscodedForSync 46, IsStereo 98, Orientation 99
    ''' and IsSpherical 100. Video_Director alone is under 64440492. Video_Compression,
    ''' Audio_Compression and Image_Compression are three separate keys.
    ''' </summary>
    Public Shared Video_Compression As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 10)
    Public Shared Video_Director As New PROPERTYKEY(New Guid("64440492-4C8B-11D1-8B70-080036B11A03"), 20)
    ''' <summary>
    ''' Under 64440491, 5 and 7 are the unused numbers between 2 and 11.
    ''' </summary>
    Public Shared Video_EncodingBitrate As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 8)
    Public Shared Video_FourCC As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 44)
    Public Shared Video_FrameHeight As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 4)
    Public Shared Video_FrameRate As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 6)
    Public Shared Video_FrameWidth As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 3)
    Public Shared Video_HorizontalAspectRatio As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 42)
    ''' <summary>
    ''' IsStereo 98, Orientation 99 and IsSpherical 100 are consecutive under 64440491. Here 100 is
    ''' an ordinary number under a shared GUID, not the own-GUID layout.
    ''' </summary>
    Public Shared Video_IsSpherical As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 100)
    Public Shared Video_IsStereo As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 98)
    Public Shared Video_Orientation As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 99)
    Public Shared Video_SampleSize As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 9)
    Public Shared Video_StreamName As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 2)
    Public Shared Video_StreamNumber As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 11)
    Public Shared Video_TotalBitrate As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 43)
    Public Shared Video_TranscodedForSync As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 46)
    Public Shared Video_VerticalAspectRatio As New PROPERTYKEY(New Guid("64440491-4C8B-11D1-8B70-080036B11A03"), 45)
    Public Shared Volume_FileSystem As New PROPERTYKEY(New Guid("9B174B35-40FF-11D2-A27E-00C04FC30871"), 4)
    ''' <summary>
    ''' Volume_IsMappedDrive has its own GUID 149C0B69 with 2, while the other two Volume_ keys are
    ''' under 9B174B35.
    ''' </summary>
    Public Shared Volume_IsMappedDrive As New PROPERTYKEY(New Guid("149C0B69-2C2D-48FC-808F-D318D78C4636"), 2)
    ''' <summary>
    ''' Volume_IsRoot at 10 is the highest number this table uses under 9B174B35.
    ''' </summary>
    Public Shared Volume_IsRoot As New PROPERTYKEY(New Guid("9B174B35-40FF-11D2-A27E-00C04FC30871"), 10)

End Class
