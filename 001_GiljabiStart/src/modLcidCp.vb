' Gathers Windows locale numbers (locale IDs, primary and sub language IDs, sort IDs and font
' character-set codes) and the bit arithmetic that packs and unpacks them. A language ID keeps the
' primary language in its low 10 bits and the sublanguage above them. A locale ID puts that 16-bit
' language ID in its low word and a sort ID in bits 16 to 19. The helpers build and split these
' values with multiply and divide shifts and read the current user's locale through the Kernel32
' import. CharSetOfLid combines them to turn a locale into the character set its text needs.
Option Compare Text
Option Strict Off
Option Explicit On

Module modLcidCp

	''' <summary>
	''' Full language IDs, each equal to MakeLangId(primary, sub); English (UK) is sublanguage 2
	''' over primary 9, 2 * 1024 + 9 = 2057 = &amp;H809, and with sort ID 0 the same number is also
	''' a complete locale ID.
	''' </summary>
	Public Const LCID_ENGLISH_UK As Short = &H809S               '* English (United Kingdom)
	Public Const LCID_ENGLICH_CANADA As Short = &H1009S             '* English (Canada)
	Public Const LCID_ENGLISH_NZ As Short = &H1409S            '* English (New Zealand)
	Public Const LCID_ENGLISH_AUSTRALIA As Short = &HC09S      '* English (Australia)
	Public Const LCID_ENGLISH_IRELAND As Short = &H1809S       '* English (Eire)
	Public Const LCID_ENGLISH_SOUTHAFRICA As Short = &H1C09S         '* English (South Africa)
	Public Const LCID_PORTUGUESE_STANDARD As Short = &H816S          '* Portuguese (Portugal)
	Public Const LCID_PORTUGUESE_BRAZIL As Short = &H416S       '* Portuguese (Brazil)
	''' <summary>
	''' These hold the same values as LidAmerican, LidJapanese, LidTaiwan, LidKorean and LidChina
	''' further down, so either name matches the same language ID.
	''' </summary>
	Public Const LCID_US As Short = &H409S
	Public Const LCID_KK As Short = &H411S
	Public Const LCID_TC As Short = &H404S
	Public Const LCID_CH As Short = &H412S
	Public Const LCID_PRC As Short = &H804S

	'/*  Primary Language Ids */

	Public Const LANG_ARABIC As Short = &H1S
	''' <summary>
	''' Primary IDs fill only the low 10 bits, so PrimaryLangId of any language ID built from them
	''' gives them back; &amp;H412 And &amp;H3FF = &amp;H12, LANG_KOREAN.
	''' </summary>
	Public Const LANG_HEBREW As Short = &HDS
	Public Const LANG_RUSSIAN As Short = &H19S
	Public Const LANG_FARSI As Short = &H29S
	Public Const LANG_ENGLISH As Short = &H9S
	Public Const LANG_KOREAN As Short = &H12S
	Public Const LANG_PORTUGUESE As Short = &H16S
	Public Const LANG_SPANISH As Short = &HAS
	Public Const LANG_CHINESE As Short = &H4S
	'; /*  following Language Ids are new APIs for WIN95/NT351QFE/NT40/WIN98 */
	Public Const LANG_POR_BRA As Short = &H416S
	Public Const LANG_POR_STD As Short = &H816S
	Public Const LANG_CHI_SIM As Short = &H804S
	Public Const LANG_CHI_TRA As Short = &H404S
	Public Const LANG_CHI_HK As Short = &HC04S
	Public Const LANG_CHI_SING As Short = &H1004S
	Public Const LANG_CHI_MAC As Short = &H1404S

	Public Const LANG_NEUTRAL As Short = &H0S
	Public Const LANG_AFRIKAANS As Short = &H36S
	Public Const LANG_ALBANIAN As Short = &H1CS
	Public Const LANG_ARMENIAN As Short = &H2BS
	Public Const LANG_ASSAMESE As Short = &H4DS
	Public Const LANG_AZERI As Short = &H2CS
	Public Const LANG_BASQUE As Short = &H2DS
	Public Const LANG_BELARUSIAN As Short = &H23S
	Public Const LANG_BENGALI As Short = &H45S
	Public Const LANG_BULGARIAN As Short = &H2S
	Public Const LANG_CATALAN As Short = &H3S
	Public Const LANG_CROATIAN As Short = &H1AS
	Public Const LANG_CZECH As Short = &H5S
	Public Const LANG_DANISH As Short = &H6S
	Public Const LANG_DUTCH As Short = &H13S
	Public Const LANG_ESTONIAN As Short = &H25S
	Public Const LANG_FAEROESE As Short = &H38S
	Public Const LANG_FINNISH As Short = &HBS
	Public Const LANG_FRENCH As Short = &HCS
	Public Const LANG_GEORGIAN As Short = &H37S
	Public Const LANG_GERMAN As Short = &H7S
	Public Const LANG_GREEK As Short = &H8S
	Public Const LANG_GUJARATI As Short = &H47S
	Public Const LANG_HINDI As Short = &H39S
	Public Const LANG_HUNGARIAN As Short = &HES
	Public Const LANG_ICELANDIC As Short = &HFS
	Public Const LANG_INDONESIAN As Short = &H21S
	Public Const LANG_ITALIAN As Short = &H10S
	Public Const LANG_JAPANESE As Short = &H11S
	Public Const LANG_KANNADA As Short = &H4BS
	Public Const LANG_KASHMIRI As Short = &H60S
	Public Const LANG_KAZAK As Short = &H3FS
	Public Const LANG_KONKANI As Short = &H57S
	Public Const LANG_LATVIAN As Short = &H26S
	Public Const LANG_LITHUANIAN As Short = &H27S
	Public Const LANG_MACEDONIAN As Short = &H2FS
	Public Const LANG_MALAY As Short = &H3ES
	Public Const LANG_MALAYALAM As Short = &H4CS
	Public Const LANG_MANIPURI As Short = &H58S
	Public Const LANG_MARATHI As Short = &H4ES
	Public Const LANG_NEPALI As Short = &H61S
	Public Const LANG_NORWEGIAN As Short = &H14S
	Public Const LANG_ORIYA As Short = &H48S
	Public Const LANG_POLISH As Short = &H15S
	Public Const LANG_PUNJABI As Short = &H46S
	Public Const LANG_ROMANIAN As Short = &H18S
	Public Const LANG_SANSKRIT As Short = &H4FS
	''' <summary>
	''' Croatian and Serbian share primary ID &amp;H1A; only the sublanguage separates them, as in
	''' LidCroatian (&amp;H41A), LidSerbianLatin (&amp;H81A) and LidSerbianCyrillic (&amp;HC1A).
	''' </summary>
	Public Const LANG_SERBIAN As Short = &H1AS
	Public Const LANG_SINDHI As Short = &H59S
	Public Const LANG_SLOVAK As Short = &H1BS
	Public Const LANG_SLOVENIAN As Short = &H24S
	Public Const LANG_SWAHILI As Short = &H41S
	Public Const LANG_SWEDISH As Short = &H1DS
	Public Const LANG_TAMIL As Short = &H49S
	Public Const LANG_TATAR As Short = &H44S
	Public Const LANG_TELUGU As Short = &H4AS
	Public Const LANG_THAI As Short = &H1ES
	Public Const LANG_TURKISH As Short = &H1FS
	Public Const LANG_UKRAINIAN As Short = &H22S
	Public Const LANG_URDU As Short = &H20S
	Public Const LANG_UZBEK As Short = &H43S
	Public Const LANG_VIETNAMESE As Short = &H2AS
	Public Const LANG_YIDDISH As Short = &H3DS

	'/*
	' *  Sub Language IDs.
	' *
	' *  The following are the sub-language ID for the neutral, default,
	' *  and Unicode sort languages (i.e. all languages except Chinese,
	' *  Japanese, and Korean).
	' */


	Public Const SUBLANG_NEUTRAL As Short = &H0S             '* language neutral
	''' <summary>
	''' Paired with LANG_NEUTRAL through MakeLangId these give 0, &amp;H400 and &amp;H800, the
	''' values of LOCALE_NEUTRAL, LANG_USER_DEFAULT and LANG_SYSTEM_DEFAULT below.
	''' </summary>
	Public Const SUBLANG_DEFAULT As Short = &H1S             '* user default
	Public Const SUBLANG_SYS_DEFAULT As Short = &H2S         '* system default

	'* Arabic (Saudi Arabia) sublanguages

	Public Const SUBLANG_ARABIC_SAUDI_ARABIA As Short = &H1S
	''' <summary>
	''' Sublanguage numbers restart at 1 for each language, so a SUBLANG value means something only
	''' beside its own primary ID; the same 2 is UK under English and Belgian under Dutch.
	''' </summary>
	Public Const SUBLANG_ARABIC_IRAQ As Short = &H2S
	Public Const SUBLANG_ARABIC_EGYPT As Short = &H3S
	Public Const SUBLANG_ARABIC_LIBYA As Short = &H4S
	Public Const SUBLANG_ARABIC_ALGERIA As Short = &H5S
	Public Const SUBLANG_ARABIC_MOROCCO As Short = &H6S
	Public Const SUBLANG_ARABIC_TUNISIA As Short = &H7S
	Public Const SUBLANG_ARABIC_OMAN As Short = &H8S
	Public Const SUBLANG_ARABIC_YEMEN As Short = &H9S
	Public Const SUBLANG_ARABIC_SYRIA As Short = &HAS
	Public Const SUBLANG_ARABIC_JORDAN As Short = &HBS
	Public Const SUBLANG_ARABIC_LEBANON As Short = &HCS
	Public Const SUBLANG_ARABIC_KUWAIT As Short = &HDS
	Public Const SUBLANG_ARABIC_UAE As Short = &HES
	Public Const SUBLANG_ARABIC_BAHRAIN As Short = &HFS
	Public Const SUBLANG_ARABIC_QATAR As Short = &H10S

	''* Azeri sublanguages
	Public Const SUBLANG_AZERI_LATIN As Short = &H1S                 '* Azeri Latin
	Public Const SUBLANG_AZERI_CYRILLIC As Short = &H2S              '* Azeri Cyrillic

	'* Chinese sublanguages
	Public Const SUBLANG_CHINESE_TRADITIONAL As Short = &H1S     '* Chinese (Taiwan)
	Public Const SUBLANG_CHINESE_SIMPLIFIED As Short = &H2S      '* Chinese (PR China)
	Public Const SUBLANG_CHINESE_HONGKONG As Short = &H3S        '* Chinese (Hong Kong)
	Public Const SUBLANG_CHINESE_SINGAPORE As Short = &H4S       '* Chinese (Singapore)
	Public Const SUBLANG_CHINESE_MACAU As Short = &H5S

	'* Dutch sublanguages
	Public Const SUBLANG_DUTCH As Short = &H1S                       '* Dutch
	Public Const SUBLANG_DUTCH_BELGIAN As Short = &H2S           '* Dutch (Belgian)

	'* English sublanguages
	Public Const SUBLANG_ENGLISH_US As Short = &H1S                  '* English (USA)
	Public Const SUBLANG_ENGLISH_UK As Short = &H2S                  '* English (UK)
	Public Const SUBLANG_ENGLISH_AUS As Short = &H3S                 '* English (Australian)
	Public Const SUBLANG_ENGLISH_CAN As Short = &H4S             '* English (Canadian)
	Public Const SUBLANG_ENGLISH_NZ As Short = &H5S              '* English (New Zealand)
	Public Const SUBLANG_ENGLISH_EIRE As Short = &H6S            '* English (Irish)
	Public Const SUBLANG_ENGLISH_SOUTH_AFRICA As Short = &H7S
	Public Const SUBLANG_ENGLISH_JAMAICA As Short = &H8S
	Public Const SUBLANG_ENGLISH_CARIBBEAN As Short = &H9S
	Public Const SUBLANG_ENGLISH_BELIZE As Short = &HAS
	Public Const SUBLANG_ENGLISH_TRINIDAD As Short = &HBS
	Public Const SUBLANG_ENGLISH_ZIMBABWE As Short = &HCS
	Public Const SUBLANG_ENGLISH_PHILIPPINES As Short = &HDS

	'* French sublanguages
	Public Const SUBLANG_FRENCH As Short = &H1S                      '* French
	Public Const SUBLANG_FRENCH_BELGIAN As Short = &H2S          '* French (Belgian)
	Public Const SUBLANG_FRENCH_CANADIAN As Short = &H3S         '* French (Canadian)
	Public Const SUBLANG_FRENCH_SWISS As Short = &H4S            '* French (Swiss)
	Public Const SUBLANG_FRENCH_LUXEMBOURG As Short = &H5S
	Public Const SUBLANG_FRENCH_MONACO As Short = &H6S

	'* German sublanguages
	Public Const SUBLANG_GERMAN As Short = &H1S                      '* German
	Public Const SUBLANG_GERMAN_SWISS As Short = &H2S            '* German (Swiss)
	Public Const SUBLANG_GERMAN_AUSTRIAN As Short = &H3S         '* German (Austrian)
	Public Const SUBLANG_GERMAN_LUXEMBOURG As Short = &H4S
	Public Const SUBLANG_GERMAN_LIECHTENSTEIN As Short = &H5S

	''* Italian sublanguages
	Public Const SUBLANG_ITALIAN As Short = &H1S                     '* Italian
	Public Const SUBLANG_ITALIAN_SWISS As Short = &H2S           '* Italian (Swiss)

	'* Kashmiri sublanguages
	Public Const SUBLANG_KASHMIRI_INDIA As Short = &H2S

	'* Korea  sublanguages
	Public Const SUBLANG_KOREAN As Short = &H1S

	'* Lithuanian sublanguages
	Public Const SUBLANG_LITHUANIAN As Short = &H1S

	'* Malay sublanguages
	Public Const SUBLANG_MALAY_MALAYSIA As Short = &H1S
	Public Const SUBLANG_MALAY_BRUNEI_DARUSSALAM As Short = &H2S
	'/* including for Indonesian */
	Public Const SUBLANG_NEPALI_INDIA As Short = &H2S

	'* Norwegian sublanguages
	Public Const SUBLANG_NORWEGIAN_BOKMAL As Short = &H1S        '* Norwegian (Bokmal)
	Public Const SUBLANG_NORWEGIAN_NYNORSK As Short = &H2S       '* Norwegian (Nynorsk)

	'* Portuguese sublanguages
	Public Const SUBLANG_PORTUGUESE As Short = &H2S
	'// Portuguese (Portugal)
	Public Const SUBLANG_PORTUGUESE_BRAZILIAN As Short = &H1S
	'// Portuguese (Brazil)

	'* Serbian sublanguages
	Public Const SUBLANG_SERBIAN_LATIN As Short = &H2S           '* Serbian (Latin)
	Public Const SUBLANG_SERBIAN_CYRILLIC As Short = &H3S
	'* Serbian (Cyrillic)

	''* Spanish sublanguages
	Public Const SUBLANG_SPANISH As Short = &H1S                     '* Spanish (Castilian)
	Public Const SUBLANG_SPANISH_MEXICAN As Short = &H2S
	Public Const SUBLANG_SPANISH_MODERN As Short = &H3S
	Public Const SUBLANG_SPANISH_GUATEMALA As Short = &H4S
	Public Const SUBLANG_SPANISH_COSTA_RICA As Short = &H5S
	Public Const SUBLANG_SPANISH_PANAMA As Short = &H6S
	Public Const SUBLANG_SPANISH_DOMINICAN_REPUBLIC As Short = &H7S
	Public Const SUBLANG_SPANISH_VENEZUELA As Short = &H8S
	Public Const SUBLANG_SPANISH_COLOMBIA As Short = &H9S
	Public Const SUBLANG_SPANISH_PERU As Short = &HAS
	Public Const SUBLANG_SPANISH_ARGENTINA As Short = &HBS
	Public Const SUBLANG_SPANISH_ECUADOR As Short = &HCS
	Public Const SUBLANG_SPANISH_CHILE As Short = &HDS
	Public Const SUBLANG_SPANISH_URUGUAY As Short = &HES
	Public Const SUBLANG_SPANISH_PARAGUAY As Short = &HFS
	Public Const SUBLANG_SPANISH_BOLIVIA As Short = &H10S
	Public Const SUBLANG_SPANISH_EL_SALVADOR As Short = &H11S
	Public Const SUBLANG_SPANISH_HONDURAS As Short = &H12S
	Public Const SUBLANG_SPANISH_NICARAGUA As Short = &H13S
	Public Const SUBLANG_SPANISH_PUERTO_RICO As Short = &H14S

	'* Swedish sublanguages
	Public Const SUBLANG_SWEDISH As Short = &H1S                     '* Swedish
	Public Const SUBLANG_SWEDISH_FINLAND As Short = &H2S
	'* Swedish (Finland)

	'* Urdu sublanguages
	Public Const SUBLANG_URDU_PAKISTAN As Short = &H1S
	Public Const SUBLANG_URDU_INDIA As Short = &H2S

	'* Uzbek sublanguages
	Public Const SUBLANG_UZBEK_LATIN As Short = &H1S                 '* Uzbek Latin
	Public Const SUBLANG_UZBEK_CYRILLIC As Short = &H2S              '* Uzbek Cyrillic

	'/*
	' *      Sorting IDs.
	' *
	' *      The following are the sort ID's for Chinese, Japanese, and Korean.
	' */

	Public Const NLS_VALID_LOCALE_MASK As Integer = &HFFFFF

	'/* default sorting */
	Public Const SORT_DEFAULT As Short = &H0S                        '* sorting default

	'/* Japanese sorting IDs */
	Public Const SORT_JAPANESE_XJIS As Short = &H0S                  '* XJIS order (default)
	''' <summary>
	''' Sort IDs sit in bits 16 to 19 of a locale ID; MakeLcid(LidJapanese, SORT_JAPANESE_UNICODE)
	''' gives 1 * 65536 + &amp;H411 = &amp;H10411, while sort ID 0 leaves the locale ID equal to the
	''' language ID.
	''' </summary>
	Public Const SORT_JAPANESE_UNICODE As Short = &H1S               '* Unicode order

	'/* Chinese sorting IDs */
	Public Const SORT_CHINESE_BIG5 As Short = &H0S                   '* BIG5 order (default)
	''' <summary>
	''' Several sort IDs share 0 because each is the default order of its own language; the language
	''' ID in the low word is what tells them apart.
	''' </summary>
	Public Const SORT_CHINESE_PRCP As Short = &H0S
	Public Const SORT_CHINESE_UNICODE As Short = &H1S                '* Unicode order
	Public Const SORT_CHINESE_PRC As Short = &H2S
	'* PRC Standard order
	'/* Korean sorting IDs */
	Public Const SORT_KOREAN_KSC As Short = &H0S                     '* KSC order (default)
	Public Const SORT_KOREAN_UNICODE As Short = &H1S                 '* Unicode order

	'/* German phonebook sorting id */
	Public Const SORT_GERMAN_PHONE_BOOK As Short = &H1S

	'/* Hungarian sorting ids */
	Public Const SORT_HUNGARIAN_DEFAULT As Short = &H0S
	Public Const SORT_HUNGARIAN_TECHNICAL As Short = &H1S

	'/* Georgian sorting IDs.  */
	Public Const SORT_GEORGIAN_TRADITIONAL As Short = &H0S
	Public Const SORT_GEORGIAN_MODERN As Short = &H1S

	''' <summary>
	''' These are MakeLangId(LANG_NEUTRAL, SUBLANG_SYS_DEFAULT) = 2 * 1024 and
	''' MakeLangId(LANG_NEUTRAL, SUBLANG_DEFAULT) = 1 * 1024.
	''' </summary>
	Public Const LANG_SYSTEM_DEFAULT As Short = &H800S
	Public Const LANG_USER_DEFAULT As Short = &H400S

	''' <summary>
	''' The LOCALE_ forms carry the same numbers because a sort ID of 0 adds nothing above the low
	''' word.
	''' </summary>
	Public Const LOCALE_SYSTEM_DEFAULT As Short = &H800S
	Public Const LOCALE_USER_DEFAULT As Short = &H400S

	Public Const LOCALE_NEUTRAL As Short = &H0S

	'/*
	' *  Charset Name Values.
	' */
	Public Const ANSI_CHARSET As Short = 0
	''' <summary>
	''' Windows font character-set codes; CharSetOfLid returns one of these, with DEFAULT_CHARSET
	''' (1) reserved for unknown and no-proofing languages.
	''' </summary>
	Public Const SHIFTJIS_CHARSET As Short = 128
	Public Const CHINESEBIG5_CHARSET As Short = 136
	Public Const HANGEUL_CHARSET As Short = 129
	Public Const GB2312_CHARSET As Short = 134
	Public Const DEFAULT_CHARSET As Short = 1
	Public Const SYMBOL_CHARSET As Short = 2
	Public Const OEM_CHARSET As Short = 255
	Public Const JOHAB_CHARSET As Short = 130
	Public Const HEBREW_CHARSET As Short = 177
	Public Const ARABIC_CHARSET As Short = 178
	Public Const GREEK_CHARSET As Short = 161
	Public Const TURKISH_CHARSET As Short = 162
	Public Const VIETNAMESE_CHARSET As Short = 163
	Public Const THAI_CHARSET As Short = 222
	Public Const EASTEUROPE_CHARSET As Short = 238
	Public Const RUSSIAN_CHARSET As Short = 204
	Public Const MAC_CHARSET As Short = 77
	Public Const BALTIC_CHARSET As Short = 186

	'//
	'// Language IDs.
	'//
	'// The following two combinations of primary language ID and
	'// sublanguage ID have special semantics:
	'//
	'//    Primary Language ID   Sublanguage ID      Result
	'//    -------------------   ---------------     ------------------------
	'//    LANG_NEUTRAL          SUBLANG_NEUTRAL     Language neutral
	'//    LANG_NEUTRAL          SUBLANG_DEFAULT     User default language
	'//    LANG_NEUTRAL          SUBLANG_SYS_DEFAULT System default language
	'//

	Public Const LidUnknown As Short = -1S
	''' <summary>
	''' Lid values are full language IDs rather than primary IDs, so CharSetOfLid compares them with
	''' the low word of a locale ID; LidUnknown (-1) becomes &amp;HFFFF once masked by
	''' LangIdFromLcid.
	''' </summary>
	Public Const LidNone As Short = 0S
	''' <summary>
	''' Shares &amp;H400 with LANG_USER_DEFAULT, so CharSetOfLid treats a user-default language ID
	''' the same as no proofing.
	''' </summary>
	Public Const LidNoProof As Short = &H400S 'NoProofing
	Public Const LidArabic As Short = &H401S 'Arabic
	Public Const LidDanish As Short = &H406S 'Danish
	Public Const LidGerman As Short = &H407S 'German
	Public Const LidSwissGerman As Short = &H807S 'SwissGerman
	Public Const LidAmerican As Short = &H409S 'American
	Public Const LidBritish As Short = &H809S 'British
	Public Const LidAustralian As Short = &HC09S 'Australian
	Public Const LidSpanish As Short = &H40AS    'Spanish
	Public Const LidFinnish As Short = &H40BS 'Finnish
	Public Const LidFrench As Short = &H40CS 'French
	Public Const LidFrenchCanadian As Short = &HC0CS 'FrenchCanadian
	Public Const LidHebrew As Short = &H40DS 'Hebrew
	Public Const LidItalian As Short = &H410S 'Italian
	Public Const LidDutch As Short = &H413S 'Dutch
	''' <summary>
	''' Primary Dutch with sublanguage 0, unlike LidDutch (&amp;H413) which carries sublanguage 1;
	''' CharSetOfLid lists both so either form is matched.
	''' </summary>
	Public Const LidDutchPreferred As Short = &H13S
	Public Const LidDutchBelgian As Short = &H813S 'DutchBelgian
	Public Const LidNorskBokmal As Short = &H414S 'Norwegian
	Public Const LidNorskNynorsk As Short = &H814S 'NorwegianNynorsk
	Public Const LidPortBrazil As Short = &H416S 'PortugueseBrazil
	Public Const LidPortIberian As Short = &H816S 'PortugueseIberian
	Public Const LidSwedish As Short = &H41DS 'Swedish
	Public Const LidCatalan As Short = &H403S 'Catalan
	Public Const LidRussian As Short = &H419S 'Russian
	Public Const LidCzech As Short = &H405S 'Czech
	Public Const LidHungarian As Short = &H40ES 'Hungarian
	Public Const LidPolish As Short = &H415S 'Polish
	Public Const LidJapanese As Short = &H411S 'Japanese
	Public Const LidKorean As Short = &H412S 'Korean
	Public Const LidTaiwan As Short = &H404S 'Taiwan
	Public Const LidChina As Short = &H804S 'China
	Public Const LidTurkish As Short = &H41FS 'Turkish
	Public Const LidGreek As Short = &H408S 'Greek
	Public Const LidBasque As Short = &H42DS 'Basque
	Public Const LidSlovenian As Short = &H424S 'Slovenian
	Public Const LidMalaysian As Short = &H43ES 'Malaysian
	Public Const LidAfrikaans As Short = &H436S 'Afrikaans

	Public Const LidBulgarian As Short = &H402S 'Bulgarian
	Public Const LidCroatian As Short = &H41AS 'Croatian
	Public Const LidEstonian As Short = &H425S 'Estonian
	Public Const LidLatvian As Short = &H426S 'Latvian
	Public Const LidLithuanian As Short = &H427S 'Lithuanian
	Public Const LidMacedonian As Short = &H42FS 'FYRMacedonian
	Public Const LidRomanian As Short = &H418S 'Romanian
	Public Const LidSerbianCyrillic As Short = &HC1AS 'SerboCroatianCyrillic
	Public Const LidSerbianLatin As Short = &H81AS    'SerboCroatianLatin
	Public Const LidByelorussian As Short = &H423S 'Byelorussian
	Public Const LidSlovak As Short = &H41BS 'Slovak
	Public Const LidUkrainian As Short = &H422S 'Ukrainian
	Public Const LidIcelandic As Short = &H40FS 'Icelandic
	Public Const LidVietnamese As Short = &H42AS 'Vietnamese
	Public Const LidThai As Short = &H41ES 'Thai

	''' <summary>
	''' GetUserDefaultLCID returns the current user's locale ID, sort bits included; callers in this
	''' module keep only its low word through LangIdFromLcid.
	''' </summary>
	Public Declare Function GetUserDefLCID Lib "Kernel32" Alias "GetUserDefaultLCID" () As Integer
	Public Declare Function GetSystemDefLCID Lib "Kernel32" Alias "GetSystemDefaultLCID" () As Integer

	''' <summary>
	''' Packs a primary ID into the low 10 bits and the sublanguage above them;
	''' MakeLangId(LANG_ENGLISH, SUBLANG_ENGLISH_UK) = 2 * 1024 Or 9 = &amp;H809. The Or combines
	''' cleanly only while lgidPrimary stays below &amp;H400.
	''' </summary>
	Public Function MakeLangId(ByVal lgidPrimary As Integer, ByVal lgidSub As Integer) As Integer
		Return (LLeftShift(lgidSub, 10) Or lgidPrimary)
	End Function
	''' <summary>
	''' Keeps the low 10 bits, so it also works on a full locale ID: &amp;HC04 And &amp;H3FF = 4
	''' (LANG_CHINESE), and &amp;H10411 And &amp;H3FF = &amp;H11 (LANG_JAPANESE).
	''' </summary>
	Public Function PrimaryLangId(ByVal lgid As Integer) As Integer
		Return (lgid And &H3FF)
	End Function
	''' <summary>
	''' Divides by 2 ^ 10 to bring the sublanguage down; SubLangId(&amp;H809) is 2057 / 1024, about
	''' 2.009, which becomes 2. Pass a language ID, not a full locale ID, because sort bits would
	''' stay in the quotient: &amp;H10809 gives 66.
	''' </summary>
	Public Function SubLangId(ByVal lgid As Integer) As Integer
		Return LRightShift(lgid, 10)
	End Function

	''' <summary>
	''' Masks with NLS_VALID_LOCALE_MASK to keep bits 0 to 19, dropping anything above the sort ID,
	''' then divides by 65536; &amp;H10411 gives 66577 / 65536, about 1.016, which becomes 1
	''' (SORT_JAPANESE_UNICODE).
	''' </summary>
	Public Function SortIdFromLcid(ByVal lcid As Integer) As Integer
		Return LRightShift((lcid And NLS_VALID_LOCALE_MASK), 16)
	End Function
	''' <summary>
	''' Keeps the low 16 bits, the language ID, and drops the sort ID; a negative input such as -1
	''' becomes &amp;HFFFF (65535), which is how CharSetOfLid forms its unknown-language case.
	''' </summary>
	Public Function LangIdFromLcid(ByVal lcid As Integer) As Integer
		Return lcid And &HFFFF
	End Function
	''' <summary>
	''' Inverse of SortIdFromLcid and LangIdFromLcid: the sort ID is moved to bit 16 and Or'ed with
	''' the language ID. Both parameters are Short, so arguments must fit the Short range.
	''' </summary>
	Public Function MakeLcid(ByVal lgid As Short, ByVal srtid As Short) As Integer
		Return CInt((LLeftShift(CInt(srtid), 16)) Or CInt(lgid))
	End Function

	''' <summary>
	''' Multiplies by 2 ^ lShift, which VB evaluates as Double, and the implicit narrowing allowed
	''' by Option Strict Off turns the product back into Integer; a product beyond the Integer range
	''' raises an overflow error instead of losing high bits.
	''' </summary>
	Public Function LLeftShift(ByVal lNum As Integer, ByVal lShift As Integer) As Integer
		Return lNum * (2 ^ lShift)
	End Function

	''' <summary>
	''' Divides by 2 ^ lShift and lets the Double quotient be narrowed back to Integer implicitly,
	''' the counterpart of LLeftShift used by SubLangId and SortIdFromLcid.
	''' </summary>
	Public Function LRightShift(ByVal lNum As Integer, ByVal lShift As Integer) As Integer
		Return lNum / (2 ^ lShift)
	End Function
	''' <summary>
	''' A user locale of &amp;H0809 gives language ID &amp;H809 and primary 9 (LANG_ENGLISH), so
	''' every English variant yields the same 9.
	''' </summary>
	Public Function GetPLId() As Integer
		Return PrimaryLangId(LangIdFromLcid(GetUserDefLCID))
	End Function
	''' <summary>
	''' Keeps the sublanguage and drops the sort ID, so the result can be compared directly with the
	''' Lid constants.
	''' </summary>
	Public Function GetLId() As Integer
		Return LangIdFromLcid(GetUserDefLCID())
	End Function
	''' <summary>
	''' Maps a locale to the font character set its script needs. The argument is reduced to its
	''' language ID first, so sort bits are ignored: &amp;H10419 becomes &amp;H419 and yields
	''' RUSSIAN_CHARSET (204).
	''' </summary>
	Public ReadOnly Property CharSetOfLid(Optional ByVal lcid As Integer = LidAmerican) As Integer
		Get
			' Starts at 0, so a language that no Case below matches returns 0, the same number as
			' ANSI_CHARSET.
			Dim ret As Integer
			Dim ttRet As Integer
			Dim lid As Integer = LangIdFromLcid(lcid)
			' LidAmerican doubles as the default argument, so an omitted argument and an explicit
			' American locale are both replaced by the user's language ID; on a user locale of
			' &H411 the result is SHIFTJIS_CHARSET (128).
			If lid = LidAmerican Then
				ttRet = LangIdFromLcid(GetUserDefLCID)
			Else
				ttRet = lid
			End If

			Select Case ttRet
				' All languages in this group return ANSI_CHARSET, including LidDutchPreferred,
				' the primary-only Dutch ID.
				Case LidAfrikaans, LidDanish, LidGerman, LidSwissGerman, LidAmerican, _
					LidBritish, LidAustralian, LidSpanish, LidFinnish, LidFrench, LidFrenchCanadian, LidItalian, _
					LidDutch, LidDutchPreferred, LidNorskBokmal, LidNorskNynorsk, _
					LidPortBrazil, LidPortIberian, LidSwedish, LidCatalan, _
					LidBasque, LidIcelandic, LidMalaysian
					ret = ANSI_CHARSET

				Case LidEstonian, LidLatvian, LidLithuanian
					ret = BALTIC_CHARSET

				Case LidArabic
					ret = ARABIC_CHARSET

				Case LidHebrew
					ret = HEBREW_CHARSET

				' Serbian Cyrillic joins the Cyrillic set here, while Serbian Latin and Croatian,
				' with the same primary &H1A, fall into EASTEUROPE_CHARSET below; these cases
				' therefore need full language IDs, not primary IDs.
				Case LidRussian, LidByelorussian, LidBulgarian, LidSerbianCyrillic, LidUkrainian
					ret = RUSSIAN_CHARSET

				Case LidCzech, LidHungarian, LidPolish, LidCroatian, LidMacedonian, _
					LidRomanian, LidSerbianLatin, LidSlovak, LidSlovenian
					ret = EASTEUROPE_CHARSET
				Case LidTurkish
					ret = TURKISH_CHARSET
				Case LidGreek
					ret = GREEK_CHARSET


				' Taiwan (&H404) and China (&H804) share primary 4 but differ in sublanguage, so
				' they get CHINESEBIG5_CHARSET and GB2312_CHARSET respectively.
				Case LidJapanese
					ret = SHIFTJIS_CHARSET

				Case LidKorean
					ret = HANGEUL_CHARSET

				Case LidChina
					ret = GB2312_CHARSET

				Case LidTaiwan
					ret = CHINESEBIG5_CHARSET

				Case LidVietnamese
					ret = VIETNAMESE_CHARSET

				Case LidThai
					ret = THAI_CHARSET

				' LangIdFromLcid(LidUnknown) evaluates to &HFFFF, so an unknown locale matches
				' here after masking, as does the no-proofing ID &H400; both return
				' DEFAULT_CHARSET (1).
				Case LangIdFromLcid(LidUnknown), LidNoProof
					ret = DEFAULT_CHARSET

			End Select

			CharSetOfLid = ret
		End Get
	End Property
End Module
