Namespace Production
	''' <summary>
	''' Each literal below is an identity, not a label. Renaming a field keeps its value, but
	''' editing a literal yields a different Guid.
	''' </summary>
	Public Class Constants

		''' <summary>
		''' Visual Basic copies a Public Const into every assembly that reads it at compile time. A
		''' changed value takes effect only after those assemblies are rebuilt.
		''' </summary>
		Public Const PRODUCTION_SUBLIST_CONDITION_KEY As String = "kCuraProductionSublistKey_913A2DD097E9484783E30F557BF28408"

		''' <summary>
		''' Guid cannot be a Visual Basic Const. So each class keeps the text as a private Const and
		''' parses it into a Shared ReadOnly Guid.
		''' </summary>
		Public Class ObjectTypeGuids
			''' <summary>
			''' Declared without an access modifier, this Const is Private to ObjectTypeGuids, so
			''' callers see only the parsed Guid below. The text uses the hyphenated form of 32 hex
			''' digits that the Guid String constructor accepts.
			''' </summary>
			Const _PRODUCTION_DATA_SOURCE As String = "7528C416-3706-4909-8805-EDDDCF75542D"
			''' <summary>
			''' The text is parsed during type initialization. A malformed literal makes every
			''' access to the class throw TypeInitializationException, rather than failing at this
			''' line.
			''' </summary>
			Public Shared ReadOnly PRODUCTION_DATA_SOURCE As Guid = New Guid(_PRODUCTION_DATA_SOURCE)
		End Class

		''' <summary>
		''' Each public Guid reads the private Const whose name adds a leading underscore. Keep the
		''' two in step when adding or removing an entry.
		''' </summary>
		Public Class ProductionFieldGuids
			''' <summary>
			''' Each Const here is Private and resolved at compile time, so any ReadOnly initializer
			''' below can read it wherever it sits in the class. No code here checks that the
			''' literals are distinct, so two entries given the same text would compare equal as
			''' Guids.
			''' </summary>
			Const _SYSTEM_CREATED_ON As String = "D130E773-4191-4C76-93C6-ADB488C23751"
			Const _SYSTEM_LAST_MODIFIED_ON As String = "C469A1B4-27D4-4DE2-B22C-8C5099E6E8DF"
			Const _SYSTEM_CREATED_BY As String = "A6F2FD5E-EFA3-4F11-AEEE-F0563AA8FE48"
			Const _SYSTEM_LAST_MODIFIED_BY As String = "A527E255-5A9B-4B38-AF3B-FF37699782DA"
			''' <summary>
			''' ARTIFACT_ID is a different literal from ProductionInformationGuids.ARTIFACTID. The
			''' two names differ by one underscore and do not stand for the same value.
			''' </summary>
			Const _ARTIFACT_ID As String = "3A259E87-0474-4575-8A38-13B3265D570B"
			''' <summary>
			''' This _NAME does not clash with the _NAME in DataSourceFieldGuids because each nested
			''' class has its own scope for private members.
			''' </summary>
			Const _NAME As String = "8845474A-8185-4401-9A27-44A51323E26D"
			Const _MARKUP_SET As String = "F5284955-B2AA-4F22-A304-13425A48EFDD"
			Const _BURN_REDACTIONS As String = "17062BED-160F-471A-8C81-934D1599590D"
			Const _ADD_IMAGE_PLACEHOLDER As String = "431B0789-53D7-48C6-B93E-79594F1E49E6"
			Const _DATE_PRODUCED As String = "D1F24F21-4BFC-49C3-A1FA-D24CE384D78E"
			Const _EMAIL_NOTIFICATION_RECIPIENTS As String = "FC1AA6FA-FF27-49DD-AA9C-ADF486A68CC0"
			Const _BRANDING_FONT_SIZE As String = "96554098-79F2-4CFB-B851-366E88923A74"
			Const _SCALE_BRANDING_FONT_FOR_VIEWER As String = "058E1081-2D70-46B5-8CF7-A08D0EE624A0"
			''' <summary>
			''' PRODUCTION_NUMBERING is one entry. None of the four values in
			''' ProductionNumberingGuids is equal to it, because each is parsed from its own
			''' literal.
			''' </summary>
			Const _PRODUCTION_NUMBERING As String = "3EB821B5-01B4-48D4-A3AB-26B2CFA5D236"
			Const _PREFIX As String = "E8373BA7-065F-4F07-85B6-1C50CD4CD24B"
			Const _SUFFIX As String = "FEA0AABF-CFDC-4889-8532-A3417B156C92"
			Const _START_NUMBER As String = "859851D2-EFC6-4510-8BCB-5E4DF1DB53BD"
			''' <summary>
			''' DIGITS_FOR_DOCUMENT_NUMBERING and DIGITS_FOR_PAGE_NUMBERING are separate entries
			''' declared far apart, and they have different literals.
			''' </summary>
			Const _DIGITS_FOR_DOCUMENT_NUMBERING As String = "4D29F986-0399-4534-922A-E4C19719415B"
			''' <summary>
			''' Headers and footers come in three parallel sets, TYPE, TEXT and FIELD, each listing
			''' left, center and right.
			''' </summary>
			Const _LEFT_HEADER_TYPE As String = "B0193617-0027-4D8D-A971-EB5AE0BC4D52"
			Const _CENTER_HEADER_TYPE As String = "A6726A67-02FA-4F34-A8E8-41C0A8C575BE"
			Const _RIGHT_HEADER_TYPE As String = "D923FF86-2B02-4CCD-BD4B-CAFDC1729B2C"
			''' <summary>
			''' The footer TYPE entries follow the three header TYPE entries in the same left,
			''' center, right order.
			''' </summary>
			Const _LEFT_FOOTER_TYPE As String = "1FEA992A-AD1C-4937-8428-825ABA4689BB"
			Const _CENTER_FOOTER_TYPE As String = "52D9A377-0EDD-4FFD-8CAF-4F604C08796A"
			Const _RIGHT_FOOTER_TYPE As String = "A00A7213-892C-4AA4-BCC1-A2FC65BDBC74"
			''' <summary>
			''' The TEXT set follows the TYPE set here, but the FIELD set is declared further down,
			''' after the sort slots. For example, the left header position has _LEFT_HEADER_TYPE,
			''' _LEFT_HEADER_TEXT and _LEFT_HEADER_FIELD, which are three distinct literals.
			''' </summary>
			Const _LEFT_HEADER_TEXT As String = "A9E9920D-1830-4B21-83A6-29BD16074D95"
			Const _CENTER_HEADER_TEXT As String = "F2623A14-CA2A-4F7B-BC98-02BCDAC5CAED"
			Const _RIGHT_HEADER_TEXT As String = "69867C53-EB95-4B65-9B4B-3F74E6490B79"
			Const _LEFT_FOOTER_TEXT As String = "393EF477-0548-4571-AB75-CE5F63CA6D92"
			Const _CENTER_FOOTER_TEXT As String = "9AA5788B-CD64-4177-B93A-4C1E377EBD35"
			Const _RIGHT_FOOTER_TEXT As String = "BABE9374-E053-4DC1-9428-0B801F868290"
			Const _KEYWORDS As String = "BD29F751-F7BF-4904-ACE7-64B26D4D7C38"
			Const _NOTES As String = "F9F8EA60-AB84-410A-A91A-A58703A4AC39"
			Const _INCLUDE_PAGE_NUMBERS As String = "67BA287E-F468-4C55-AE65-3DEA3F6A804D"
			Const _DOCUMENT_PAGE_SEPARATOR As String = "C180F1CB-A500-4E67-9016-1323649E9713"
			Const _DIGITS_FOR_PAGE_NUMBERING As String = "D435D806-963D-45F2-B629-45B675776ACE"
			''' <summary>
			''' PRODUCTION_SET, MERGE_EXISTING_SET and LEGACY_PRODUCTION_SET parse three different
			''' literals, and none of them stands in for another.
			''' </summary>
			Const _PRODUCTION_SET As String = "44E21ED5-796E-4679-B46A-A3E23E55D073"
			Const _MERGE_EXISTING_SET As String = "12092F60-6C0A-4DF0-8326-1FF41AAB26B2"
			Const _WARNINGERROR_ALERT_FLAG As String = "E86156D2-62D6-453B-885B-616D337C74F2"
			''' <summary>
			''' These Consts have no As clause, so each takes its type, String, from its literal.
			''' New Guid therefore receives the same String overload used by the fields declared As
			''' String.
			''' </summary>
			Const _END_BATES_FIELD = "4675A0FF-0949-4BB4-940B-08E49B985CA7"
			Const _ATTACHMENT_RELATIONAL_FIELD = "334220CD-E9EA-4CE2-A4FE-4445EB2A98EF"
			Const _BEGIN_ATTACHMENT_FIELD = "6E8157D5-86CE-4643-9E19-785B019A2B8B"
			Const _END_ATTACHMENT_FIELD = "57AF8CA8-CCC5-4F7B-AD17-EB291BE7B2E9"
			''' <summary>
			''' Const order has no effect on the public fields. Only the name passed to New Guid
			''' links each public field to its Const.
			''' </summary>
			Const _BEGIN_BATES_FIELD = "AE5BB5B9-CA10-4100-8633-EB5BBAA6A0D8"
			''' <summary>
			''' There are five numbered sort slots. Slot n pairs SORT_ORDER_n__FIELD with
			''' SORT_ORDER_n__ASCDESC.
			''' </summary>
			Const _SORT_ORDER_1__FIELD = "FF584BAF-C945-47C1-A37D-DE952C32E5F3"
			Const _SORT_ORDER_2__FIELD = "3E8DC18B-1FD3-4259-BB6B-C7E0338CEC8D"
			Const _SORT_ORDER_3__FIELD = "99E24F7A-C259-4EDC-B2D8-16536EBF0899"
			Const _SORT_ORDER_4__FIELD = "E42248D0-48D3-45C0-A934-15878C3C1E12"
			Const _SORT_ORDER_5__FIELD = "B698B4A5-F4A1-48C7-A4F9-B65E1EA0520A"
			''' <summary>
			''' The ASCDESC Consts are declared as a block after all five FIELD Consts rather than
			''' interleaved with them. Position in the list is therefore not the pairing; the digit
			''' in the name is.
			''' </summary>
			Const _SORT_ORDER_1__ASCDESC = "06100BFF-A79C-459B-A151-9780034BB018"
			Const _SORT_ORDER_2__ASCDESC = "EFA4082D-3FAB-4245-B597-BAA59C00679A"
			Const _SORT_ORDER_3__ASCDESC = "0E4EAB9E-A42A-4531-B958-B0657D5A76F6"
			Const _SORT_ORDER_4__ASCDESC = "899E7FA0-5725-4B66-B753-A83B66EBD07F"
			Const _SORT_ORDER_5__ASCDESC = "EEB4CE8E-871E-4EEC-9EFD-A42D06D23140"
			''' <summary>
			''' This FIELD set is the third header and footer set. It sits apart from the TYPE and
			''' TEXT sets but keeps the same left, center, right order.
			''' </summary>
			Const _LEFT_HEADER_FIELD As String = "84EC659F-441A-4DD7-8CF9-D972A84594FE"
			Const _CENTER_HEADER_FIELD As String = "A993C0A7-83D7-4E63-B551-B1BAD81580DF"
			Const _RIGHT_HEADER_FIELD As String = "81AED334-D205-4BBB-9359-1F9699CC09DC"
			Const _LEFT_FOOTER_FIELD As String = "5096ACDA-C053-4EAB-9D4B-3E5D6E4A2153"
			Const _CENTER_FOOTER_FIELD As String = "53A76DF4-095E-4C7C-8B62-E1891295F997"
			Const _RIGHT_FOOTER_FIELD As String = "9B80F868-6F0F-425C-AF45-D32747770ECF"
			''' <summary>
			''' _STATUS identifies a field, and its literal differs from all thirteen values in
			''' ProductionStatusGuids. A status value is never equal to STATUS itself.
			''' </summary>
			Const _STATUS As String = "9367D894-2C3D-42B1-91D0-B6931E1A62D4"
			Const _PRODUCED_DOCUMENTS As String = "B72794DD-706D-48D4-89F1-146B34EA1979"
			Const _DOCUMENTS_HAVE_REDACTIONS As String = "AE93EAA4-98DC-42E4-A8A6-75F66BA04CCA"
			Const _IMPORTED As String = "4111E966-604C-49C6-9420-ECA4A4629714"
			Const _LEGACY_PRODUCTION_SET As String = "F9F15BB6-1758-47F7-BA57-67E2A41D2A23"
			Const _RESTRICTION_OVERRIDE_BY As String = "226799DE-4D96-4D45-B16C-D3B9B7B0CE2E"
			Const _RESTRICTION_OVERRIDE_ON As String = "13FCB396-E533-478D-9A96-094459D793B6"
			''' <summary>
			''' The producing and imaging percentages are separate entries with different literals.
			''' </summary>
			Const _PERCENTAGE_COMPLETE_PRODUCING As String = "A264D39E-2072-4643-B806-092780DC7B3A"
			Const _PERCENTAGE_COMPLETE_IMAGING As String = "43713822-1392-4817-A11C-87E1C0C31A7F"
			''' <summary>
			''' LAST_RUN_ERROR and LAST_RUN_STATUS are separate from _STATUS and from each other.
			''' </summary>
			Const _LAST_RUN_ERROR As String = "984EB65F-0653-4BE9-9A6B-7BFE973DF193"
			Const _LAST_RUN_STATUS As String = "28CFBD50-A6B0-4B08-BAFC-04C4DC47A22A"
			''' <summary>
			''' Each new entry needs a Const here and a matching public ReadOnly below, because
			''' nothing but the New Guid argument connects the two.
			''' </summary>
			Const _COPY_PRODUCTION_ON_WORKSPACE_CREATE As String = "71BC6045-E2FE-4F12-80F6-AEE298B124F7"

			''' <summary>
			''' Guid is a value type, so callers receive a copy, and ReadOnly stops reassignment.
			''' Compare with = or Equals, which test the full 16-byte value.
			''' </summary>
			Public Shared ReadOnly SYSTEM_CREATED_ON As Guid = New Guid(_SYSTEM_CREATED_ON)
			''' <summary>
			''' These initializers run in declaration order inside the class's type initializer. The
			''' runtime runs that initializer once, before the first read of any Shared field, so
			''' one malformed Const fails every field here, as in ObjectTypeGuids.
			''' </summary>
			Public Shared ReadOnly SYSTEM_LAST_MODIFIED_ON As Guid = New Guid(_SYSTEM_LAST_MODIFIED_ON)
			Public Shared ReadOnly SYSTEM_CREATED_BY As Guid = New Guid(_SYSTEM_CREATED_BY)
			Public Shared ReadOnly SYSTEM_LAST_MODIFIED_BY As Guid = New Guid(_SYSTEM_LAST_MODIFIED_BY)
			Public Shared ReadOnly ARTIFACT_ID As Guid = New Guid(_ARTIFACT_ID)
			Public Shared ReadOnly NAME As Guid = New Guid(_NAME)
			Public Shared ReadOnly MARKUP_SET As Guid = New Guid(_MARKUP_SET)
			Public Shared ReadOnly BURN_REDACTIONS As Guid = New Guid(_BURN_REDACTIONS)
			Public Shared ReadOnly ADD_IMAGE_PLACEHOLDER As Guid = New Guid(_ADD_IMAGE_PLACEHOLDER)
			Public Shared ReadOnly DATE_PRODUCED As Guid = New Guid(_DATE_PRODUCED)
			Public Shared ReadOnly EMAIL_NOTIFICATION_RECIPIENTS As Guid = New Guid(_EMAIL_NOTIFICATION_RECIPIENTS)
			Public Shared ReadOnly BRANDING_FONT_SIZE As Guid = New Guid(_BRANDING_FONT_SIZE)
			Public Shared ReadOnly SCALE_BRANDING_FONT_FOR_VIEWER As Guid = New Guid(_SCALE_BRANDING_FONT_FOR_VIEWER)
			Public Shared ReadOnly PRODUCTION_NUMBERING As Guid = New Guid(_PRODUCTION_NUMBERING)
			Public Shared ReadOnly PREFIX As Guid = New Guid(_PREFIX)
			Public Shared ReadOnly SUFFIX As Guid = New Guid(_SUFFIX)
			Public Shared ReadOnly START_NUMBER As Guid = New Guid(_START_NUMBER)
			Public Shared ReadOnly DIGITS_FOR_DOCUMENT_NUMBERING As Guid = New Guid(_DIGITS_FOR_DOCUMENT_NUMBERING)
			Public Shared ReadOnly LEFT_HEADER_TYPE As Guid = New Guid(_LEFT_HEADER_TYPE)
			Public Shared ReadOnly CENTER_HEADER_TYPE As Guid = New Guid(_CENTER_HEADER_TYPE)
			Public Shared ReadOnly RIGHT_HEADER_TYPE As Guid = New Guid(_RIGHT_HEADER_TYPE)
			Public Shared ReadOnly LEFT_FOOTER_TYPE As Guid = New Guid(_LEFT_FOOTER_TYPE)
			Public Shared ReadOnly CENTER_FOOTER_TYPE As Guid = New Guid(_CENTER_FOOTER_TYPE)
			Public Shared ReadOnly RIGHT_FOOTER_TYPE As Guid = New Guid(_RIGHT_FOOTER_TYPE)
			Public Shared ReadOnly LEFT_HEADER_TEXT As Guid = New Guid(_LEFT_HEADER_TEXT)
			Public Shared ReadOnly CENTER_HEADER_TEXT As Guid = New Guid(_CENTER_HEADER_TEXT)
			Public Shared ReadOnly RIGHT_HEADER_TEXT As Guid = New Guid(_RIGHT_HEADER_TEXT)
			Public Shared ReadOnly LEFT_FOOTER_TEXT As Guid = New Guid(_LEFT_FOOTER_TEXT)
			Public Shared ReadOnly CENTER_FOOTER_TEXT As Guid = New Guid(_CENTER_FOOTER_TEXT)
			Public Shared ReadOnly RIGHT_FOOTER_TEXT As Guid = New Guid(_RIGHT_FOOTER_TEXT)
			Public Shared ReadOnly KEYWORDS As Guid = New Guid(_KEYWORDS)
			Public Shared ReadOnly NOTES As Guid = New Guid(_NOTES)
			Public Shared ReadOnly INCLUDE_PAGE_NUMBERS As Guid = New Guid(_INCLUDE_PAGE_NUMBERS)
			Public Shared ReadOnly DOCUMENT_PAGE_SEPARATOR As Guid = New Guid(_DOCUMENT_PAGE_SEPARATOR)
			Public Shared ReadOnly DIGITS_FOR_PAGE_NUMBERING As Guid = New Guid(_DIGITS_FOR_PAGE_NUMBERING)
			Public Shared ReadOnly PRODUCTION_SET As Guid = New Guid(_PRODUCTION_SET)
			Public Shared ReadOnly MERGE_EXISTING_SET As Guid = New Guid(_MERGE_EXISTING_SET)
			Public Shared ReadOnly WARNINGERROR_ALERT_FLAG As Guid = New Guid(_WARNINGERROR_ALERT_FLAG)
			''' <summary>
			''' END_BATES_FIELD differs from ProductionInformationGuids.END_BATES, and
			''' BEGIN_BATES_FIELD differs from BEGIN_BATES. The _FIELD suffix marks a separate
			''' entry, not an alias.
			''' </summary>
			Public Shared ReadOnly END_BATES_FIELD As Guid = New Guid(_END_BATES_FIELD)
			Public Shared ReadOnly ATTACHMENT_RELATIONAL_FIELD As Guid = New Guid(_ATTACHMENT_RELATIONAL_FIELD)
			''' <summary>
			''' The attachment entries here also differ from BEGIN_ATTACHMENT and END_ATTACHMENT in
			''' ProductionInformationGuids.
			''' </summary>
			Public Shared ReadOnly BEGIN_ATTACHMENT_FIELD As Guid = New Guid(_BEGIN_ATTACHMENT_FIELD)
			Public Shared ReadOnly END_ATTACHMENT_FIELD As Guid = New Guid(_END_ATTACHMENT_FIELD)
			Public Shared ReadOnly BEGIN_BATES_FIELD As Guid = New Guid(_BEGIN_BATES_FIELD)
			''' <summary>
			''' The public slot fields follow the Const order, five FIELD entries and then five
			''' ASCDESC entries. The double underscore is part of each name and must be written
			''' exactly.
			''' </summary>
			Public Shared ReadOnly SORT_ORDER_1__FIELD As Guid = New Guid(_SORT_ORDER_1__FIELD)
			Public Shared ReadOnly SORT_ORDER_2__FIELD As Guid = New Guid(_SORT_ORDER_2__FIELD)
			Public Shared ReadOnly SORT_ORDER_3__FIELD As Guid = New Guid(_SORT_ORDER_3__FIELD)
			Public Shared ReadOnly SORT_ORDER_4__FIELD As Guid = New Guid(_SORT_ORDER_4__FIELD)
			Public Shared ReadOnly SORT_ORDER_5__FIELD As Guid = New Guid(_SORT_ORDER_5__FIELD)
			Public Shared ReadOnly SORT_ORDER_1__ASCDESC As Guid = New Guid(_SORT_ORDER_1__ASCDESC)
			Public Shared ReadOnly SORT_ORDER_2__ASCDESC As Guid = New Guid(_SORT_ORDER_2__ASCDESC)
			Public Shared ReadOnly SORT_ORDER_3__ASCDESC As Guid = New Guid(_SORT_ORDER_3__ASCDESC)
			Public Shared ReadOnly SORT_ORDER_4__ASCDESC As Guid = New Guid(_SORT_ORDER_4__ASCDESC)
			Public Shared ReadOnly SORT_ORDER_5__ASCDESC As Guid = New Guid(_SORT_ORDER_5__ASCDESC)
			''' <summary>
			''' For example, CENTER_FOOTER_TYPE, CENTER_FOOTER_TEXT and CENTER_FOOTER_FIELD are
			''' three different Guids. Code that needs all three must read each one.
			''' </summary>
			Public Shared ReadOnly LEFT_HEADER_FIELD As Guid = New Guid(_LEFT_HEADER_FIELD)
			Public Shared ReadOnly CENTER_HEADER_FIELD As Guid = New Guid(_CENTER_HEADER_FIELD)
			Public Shared ReadOnly RIGHT_HEADER_FIELD As Guid = New Guid(_RIGHT_HEADER_FIELD)
			Public Shared ReadOnly LEFT_FOOTER_FIELD As Guid = New Guid(_LEFT_FOOTER_FIELD)
			Public Shared ReadOnly CENTER_FOOTER_FIELD As Guid = New Guid(_CENTER_FOOTER_FIELD)
			Public Shared ReadOnly RIGHT_FOOTER_FIELD As Guid = New Guid(_RIGHT_FOOTER_FIELD)
			''' <summary>
			''' Brackets only escape the identifier; callers can write ProductionFieldGuids.STATUS
			''' without them.
			''' </summary>
			Public Shared ReadOnly [STATUS] As Guid = New Guid(_STATUS)
			''' <summary>
			''' PRODUCED_DOCUMENTS differs from ProductionStatusGuids.PRODUCED. The shared word does
			''' not make them equal.
			''' </summary>
			Public Shared ReadOnly PRODUCED_DOCUMENTS As Guid = New Guid(_PRODUCED_DOCUMENTS)
			''' <summary>
			''' DOCUMENTS_HAVE_REDACTIONS and ProductionInformationGuids.HAS_REDACTIONS parse
			''' different literals.
			''' </summary>
			Public Shared ReadOnly DOCUMENTS_HAVE_REDACTIONS As Guid = New Guid(_DOCUMENTS_HAVE_REDACTIONS)
			Public Shared ReadOnly IMPORTED As Guid = New Guid(_IMPORTED)
			''' <summary>
			''' LEGACY_PRODUCTION_SET is not equal to PRODUCTION_SET.
			''' </summary>
			Public Shared ReadOnly LEGACY_PRODUCTION_SET As Guid = New Guid(_LEGACY_PRODUCTION_SET)
			Public Shared ReadOnly RESTRICTION_OVERRIDE_BY As Guid = New Guid(_RESTRICTION_OVERRIDE_BY)
			Public Shared ReadOnly RESTRICTION_OVERRIDE_ON As Guid = New Guid(_RESTRICTION_OVERRIDE_ON)
			Public Shared ReadOnly PERCENTAGE_COMPLETE_PRODUCING As Guid = New Guid(_PERCENTAGE_COMPLETE_PRODUCING)
			Public Shared ReadOnly PERCENTAGE_COMPLETE_IMAGING As Guid = New Guid(_PERCENTAGE_COMPLETE_IMAGING)
			Public Shared ReadOnly LAST_RUN_ERROR As Guid = New Guid(_LAST_RUN_ERROR)
			Public Shared ReadOnly LAST_RUN_STATUS As Guid = New Guid(_LAST_RUN_STATUS)
			''' <summary>
			''' A new field can go after this line. None of these initializers reads another Shared
			''' field, so their order changes no value.
			''' </summary>
			Public Shared ReadOnly COPY_PRODUCTION_ON_WORKSPACE_CREATE As Guid = New Guid(_COPY_PRODUCTION_ON_WORKSPACE_CREATE)
		End Class

		''' <summary>
		''' The four numbering values are independent Guids compared by equality, and none of them
		''' encodes another. Each is parsed from its own private Const, as in ProductionFieldGuids.
		''' </summary>
		Public Class ProductionNumberingGuids
			Const _PAGE_LEVEL_NUMBERING As String = "B9A1DD16-29A8-4399-BBD0-448482969E0A"
			Const _DOCUMENT_LEVEL_NUMBERING As String = "27380A45-4857-40FB-ADCF-B907DDAB78C0"
			Const _ORIGINAL_IMAGE_NUMBERING As String = "9E8DE60B-9909-4127-8D84-19AAE1500316"
			Const _EXISTING_PRODUCTION_NUMBERING As String = "CFB87950-CFED-449C-8558-606D04B0DE84"

			Public Shared ReadOnly PAGE_LEVEL_NUMBERING As Guid = New Guid(_PAGE_LEVEL_NUMBERING)
			Public Shared ReadOnly DOCUMENT_LEVEL_NUMBERING As Guid = New Guid(_DOCUMENT_LEVEL_NUMBERING)
			Public Shared ReadOnly ORIGINAL_IMAGE_NUMBERING As Guid = New Guid(_ORIGINAL_IMAGE_NUMBERING)
			''' <summary>
			''' EXISTING_PRODUCTION_NUMBERING is not equal to PRODUCTION_NUMBERING in
			''' ProductionFieldGuids.
			''' </summary>
			Public Shared ReadOnly EXISTING_PRODUCTION_NUMBERING As Guid = New Guid(_EXISTING_PRODUCTION_NUMBERING)

		End Class

		''' <summary>
		''' Each nested class is its own type with its own type initializer. A bad literal here
		''' would fail only DocumentFieldGuids, not the classes beside it.
		''' </summary>
		Public Class DocumentFieldGuids
			Const _PRODUCTION_DOCUMENT As String = "6FB241AE-0E5F-44B6-B3A4-54984DD29751"
			''' <summary>
			''' This is a separate value from ProductionInformationGuids.DOCUMENT and
			''' DOCUMENTS_DOCUMENT, not an alias of either.
			''' </summary>
			Public Shared ReadOnly PRODUCTION_DOCUMENT As Guid = New Guid(_PRODUCTION_DOCUMENT)
		End Class

		''' <summary>
		''' Statuses are independent Guids with no ordering. Compare them by equality, never by
		''' declaration order or by Guid comparison.
		''' </summary>
		Public Class ProductionStatusGuids
			''' <summary>
			''' The private Const names need not match the public ones because nothing outside this
			''' class sees them. Only the New Guid arguments below tie each Const to its field.
			''' </summary>
			Const _NEW As String = "1B93BCAF-4BAE-413C-A48D-FF0279B8E701"
			Const _STAGING As String = "9FEFEE05-B044-4445-BFFD-DC6B460C8953"
			Const _STAGING_ERROR As String = "7B047193-2B4A-4EE6-A4F5-1F5BD1497DC4"
			''' <summary>
			''' STAGING, STAGING_ERROR and STAGED are three separate values, and a status equal to
			''' one of them equals neither of the others.
			''' </summary>
			Const _STAGED As String = "6A3D2B4D-72FF-4775-A1A8-9A78B667F7F0"
			Const _PRODUCING As String = "4DC4A618-F82C-4755-B787-E13C9AFB23B2"
			Const _BRANDING As String = "90E234B0-E00F-4EC1-91EF-994BAA4AEA09"
			Const _PRODUCED As String = "2D0AA91F-4589-4733-B87D-BBFD6F869FE3"
			''' <summary>
			''' PRODUCED_WITH_ERROR is its own value, so a test against PRODUCED alone returns False
			''' for it.
			''' </summary>
			Const _PRODUCED_WITH_ERROR As String = "E5CC56EC-1F7B-447D-B450-F8D8C7F27FFD"
			Const _ERROR As String = "D7DCEA02-69DA-4184-B9D8-71F4396A33CD"
			Const _WAITING As String = "FB231A51-E84D-4D6A-A735-DE32780F7FF5"
			''' <summary>
			''' The three PRODUCING_CREATING_ entries are separate from _PRODUCING. A status equal
			''' to one of them is not equal to PRODUCING.
			''' </summary>
			Const _PRODUCING_CREATING_PLACEHOLDER_IMAGES As String = "7AF5BE8A-C15D-4AAE-A30B-00DF9E0A1D2B"
			Const _PRODUCING_CREATING_AND_APPLYING_BATES_NUMBERS As String = "C02E621C-1366-4D65-8F4F-ACD1E9D86E25"
			Const _PRODUCING_CREATING_BRANDING_QUEUE_RECORDS As String = "C4864FE0-EDCB-4A17-94CF-BB817BA9AD55"

			''' <summary>
			''' Two public names differ from their Consts: NEW_STATUS reads _NEW, and ERRORS reads
			''' _ERROR.
			''' </summary>
			Public Shared ReadOnly NEW_STATUS As Guid = New Guid(_NEW)
			Public Shared ReadOnly STAGING As Guid = New Guid(_STAGING)
			Public Shared ReadOnly STAGING_ERROR As Guid = New Guid(_STAGING_ERROR)
			Public Shared ReadOnly STAGED As Guid = New Guid(_STAGED)
			''' <summary>
			''' For example, comparing a status to PRODUCING with = is True only for PRODUCING
			''' itself, and False for BRANDING or any PRODUCING_CREATING_ value below.
			''' </summary>
			Public Shared ReadOnly PRODUCING As Guid = New Guid(_PRODUCING)
			Public Shared ReadOnly BRANDING As Guid = New Guid(_BRANDING)
			Public Shared ReadOnly PRODUCED As Guid = New Guid(_PRODUCED)
			Public Shared ReadOnly PRODUCED_WITH_ERROR As Guid = New Guid(_PRODUCED_WITH_ERROR)
			''' <summary>
			''' ERRORS, STAGING_ERROR and PRODUCED_WITH_ERROR are three distinct values, so checking
			''' ERRORS alone misses the other two.
			''' </summary>
			Public Shared ReadOnly ERRORS As Guid = New Guid(_ERROR)
			Public Shared ReadOnly WAITING As Guid = New Guid(_WAITING)
			Public Shared ReadOnly PRODUCING_CREATING_PLACEHOLDER_IMAGES As Guid = New Guid(_PRODUCING_CREATING_PLACEHOLDER_IMAGES)
			Public Shared ReadOnly PRODUCING_CREATING_AND_APPLYING_BATES_NUMBERS As Guid = New Guid(_PRODUCING_CREATING_AND_APPLYING_BATES_NUMBERS)
			''' <summary>
			''' This is the last of the thirteen statuses. A new status needs both a Const above and
			''' a ReadOnly here.
			''' </summary>
			Public Shared ReadOnly PRODUCING_CREATING_BRANDING_QUEUE_RECORDS As Guid = New Guid(_PRODUCING_CREATING_BRANDING_QUEUE_RECORDS)

		End Class
		''' <summary>
		''' NAME and PRODUCTION_TYPE here have different values from same-named fields in other
		''' classes. Qualify them by class when several are in scope.
		''' </summary>
		Public Class DataSourceFieldGuids
			Const _NAME As String = "AF186C47-9A45-4F0E-A1CD-08E13C59CA83"
			''' <summary>
			''' PARENT_PRODUCTION differs from ProductionInformationGuids.PRODUCTION. The two are
			''' not interchangeable.
			''' </summary>
			Const _PARENT_PRODUCTION As String = "9709AFA4-8688-4C9A-B4E9-E380B9AAD4A4"
			Const _PRODUCTION_TYPE As String = "CCFBF78F-1056-4438-8DDE-7EAC5DCFE21B"

			Public Shared ReadOnly NAME As Guid = New Guid(_NAME)
			Public Shared ReadOnly PARENT_PRODUCTION As Guid = New Guid(_PARENT_PRODUCTION)
			''' <summary>
			''' None of the three values in DataSourceProductionTypeGuids is equal to this
			''' PRODUCTION_TYPE, because each has its own literal.
			''' </summary>
			Public Shared ReadOnly PRODUCTION_TYPE As Guid = New Guid(_PRODUCTION_TYPE)
		End Class

		''' <summary>
		''' BOTH is its own value, not a combination of IMAGES and NATIVES. Guids cannot be combined
		''' like flags.
		''' </summary>
		Public Class DataSourceProductionTypeGuids
			Const _IMAGES As String = "657C1197-4594-4B72-B6B1-A8FB8969C992"
			Const _NATIVES As String = "69EC0E8B-8B5D-426D-9C3E-3AA62A621243"
			Const _BOTH As String = "E6204438-8460-450C-AE5D-C11F4079D214"

			Public Shared ReadOnly IMAGES As Guid = New Guid(_IMAGES)
			Public Shared ReadOnly NATIVES As Guid = New Guid(_NATIVES)
			''' <summary>
			''' For example, a value equal to BOTH is not equal to IMAGES, so a check that tests
			''' only IMAGES returns False for BOTH.
			''' </summary>
			Public Shared ReadOnly BOTH As Guid = New Guid(_BOTH)
		End Class

		''' <summary>
		''' Unlike the classes above, these literals are parsed inline with no private Const. The
		''' same type-initialization rule applies.
		''' </summary>
		Public Class ProductionInformationGuids
			''' <summary>
			''' Brackets let the keyword Object serve as a field name.
			''' </summary>
			Public Shared ReadOnly [OBJECT] As Guid = New Guid("11F4D584-C2A7-4E13-8458-D2C031FA40B6")
			Public Shared ReadOnly NAME As Guid = New Guid("157F0E05-0EBA-4D1A-B4EE-44BA93BA3F8C")
			''' <summary>
			''' DOCUMENT and DOCUMENTS_DOCUMENT are also distinct from each other, not two names for
			''' one value.
			''' </summary>
			Public Shared ReadOnly DOCUMENT As Guid = New Guid("E1B927C4-28A1-4BD5-B5A9-7F521EDEDC97")
			Public Shared ReadOnly DOCUMENTS_DOCUMENT As Guid = New Guid("917599EB-0D35-4F4F-BD0D-10046414FB61")
			Public Shared ReadOnly PRODUCTION_TYPE As Guid = New Guid("86BE6D7C-D8FB-48E6-9C39-E793D635D8C4")
			''' <summary>
			''' END_ATTACHMENT, BEGIN_ATTACHMENT, END_BATES and BEGIN_BATES each differ from the
			''' matching _FIELD entry in ProductionFieldGuids.
			''' </summary>
			Public Shared ReadOnly END_ATTACHMENT As Guid = New Guid("87031E76-2039-42A7-AD41-67F54F15FD4F")
			Public Shared ReadOnly BEGIN_ATTACHMENT As Guid = New Guid("33893C2F-F76F-4B70-B94B-E95CEC141E8C")
			Public Shared ReadOnly END_BATES As Guid = New Guid("0E0C0EFE-D218-42AE-A291-D02AFF404C1E")
			Public Shared ReadOnly BEGIN_BATES As Guid = New Guid("C5986735-17DE-452E-B841-AF7685D9572A")
			''' <summary>
			''' PRODUCTION, [OBJECT] and DATA_SOURCE are three separate values.
			''' </summary>
			Public Shared ReadOnly PRODUCTION As Guid = New Guid("98757773-3BBF-4956-9AAC-BCB1BACCB181")
			''' <summary>
			''' ARTIFACTID has no underscore and a different value from
			''' ProductionFieldGuids.ARTIFACT_ID.
			''' </summary>
			Public Shared ReadOnly ARTIFACTID As Guid = New Guid("4AC7D51F-4692-439D-A32B-5449E9BD1A91")
			''' <summary>
			''' HAS_REDACTIONS is not equal to ProductionFieldGuids.DOCUMENTS_HAVE_REDACTIONS.
			''' </summary>
			Public Shared ReadOnly HAS_REDACTIONS As Guid = New Guid("7C8387FD-2F6F-43E4-9BC9-16292AD8B127")
			''' <summary>
			''' SORT_ORDER is a single entry, separate from all ten numbered slot fields in
			''' ProductionFieldGuids.
			''' </summary>
			Public Shared ReadOnly SORT_ORDER As Guid = New Guid("49727FB2-8026-4566-A3CD-39FE74133878")
			''' <summary>
			''' DATA_SOURCE differs from ObjectTypeGuids.PRODUCTION_DATA_SOURCE.
			''' </summary>
			Public Shared ReadOnly DATA_SOURCE As Guid = New Guid("4E857002-79AA-4F56-8042-9DEDE794B1CF")
			''' <summary>
			''' Guid parsing ignores hex case, so this lower-case literal gives the same value as
			''' its upper-case form.
			''' </summary>
			Public Shared ReadOnly PRODUTCION_NAME As Guid = New Guid("2420d1ba-a12f-4b87-bcc6-59718a7c2954")
		End Class
	End Class
End Namespace
