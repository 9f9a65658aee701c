' Lists the languages the program can use, each with a two-letter language code, a description key
' looked up in Literals, and flag images. Explicit values fix each member's number, so reordering
' the list leaves stored values unchanged. The first seven members carry UITranslationAvailable,
' and Basque onward do not.
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Enum Languages
    ''' <summary>
    ''' SystemLanguage is the zero default and has no language code, only an Images32 flag.
    ''' </summary>
    <DescriptionAttribute(GetType(Literals), "SystemLanguage")>
    <Image(Images32.FlagGeneric)>
    <UITranslationAvailable>
    SystemLanguage = 0

    <DescriptionAttribute("es", GetType(Literals), "Spanish")>
    <Image(Images16.FlagSpain, Images32.FlagSpain)>
    <UITranslationAvailable>
    Spanish = 1

    <DescriptionAttribute("en", GetType(Literals), "English")>
    <Image(Images16.FlagEngland, Images32.FlagEngland)>
    <UITranslationAvailable>
    English = 2

    <DescriptionAttribute("ca", GetType(Literals), "Catalan")>
    <Image(Images16.FlagCatalonia, Images32.FlagCatalonia)>
    <UITranslationAvailable>
    Catalan = 3

    <DescriptionAttribute("pt", GetType(Literals), "Portuguese")>
    <Image(Images16.FlagPortugal, Images32.FlagPortugal)>
    <UITranslationAvailable>
    Portuguese = 4

    <DescriptionAttribute("de", GetType(Literals), "German")>
    <Image(Images16.FlagGermany, Images32.FlagGermany)>
    <UITranslationAvailable>
    German = 5

    <DescriptionAttribute("fr", GetType(Literals), "French")>
    <Image(Images16.FlagFrance, Images32.FlagFrance)>
    <UITranslationAvailable>
    French = 6

    ''' <summary>
    ''' From here to the end, no member carries UITranslationAvailable.
    ''' </summary>
    <DescriptionAttribute("eu", GetType(Literals), "Basque")>
    <Image(Images16.FlagBasque, Images32.FlagBasque)>
    Basque = 7

    <DescriptionAttribute("ar", GetType(Literals), "Arab")>
    <Image(Images16.FlagArab, Images32.FlagArab)>
    Arab = 8

    <DescriptionAttribute("it", GetType(Literals), "Italian")>
    <Image(Images16.FlagItaly, Images32.FlagItaly)>
    Italian = 9

    <DescriptionAttribute("no", GetType(Literals), "Norse")>
    <Image(Images16.FlagNorway, Images32.FlagNorway)>
    Norse = 10

    <DescriptionAttribute("ru", GetType(Literals), "Russian")>
    <Image(Images16.FlagRussia, Images32.FlagRussia)>
    Russian = 11
End Enum
