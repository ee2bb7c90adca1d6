Imports System

Namespace Schema
    
    <Serializable(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsdplus","7.0.0.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.evvovo.com/bxf2"),  _
     System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.evvovo.com/bxf2", IsNullable:=false)>  _
    Public Enum AngularUnitType
        
        <System.Xml.Serialization.XmlEnumAttribute("degree")>  _
        Degree
        
        <System.Xml.Serialization.XmlEnumAttribute("radians")>  _
        Radians
    End Enum
    
    <Serializable(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsdplus","7.0.0.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.evvovo.com/bxf2/bxf2snp"),  _
     System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=false)>  _
    Public Enum SnippetVersion
        
        <System.Xml.Serialization.XmlEnumAttribute("2.2.0")>  _
        Item220
    End Enum
    
    <Serializable(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsdplus","7.0.0.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.evvovo.com/bxf2"),  _
     System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.evvovo.com/bxf2", IsNullable:=false)>  _
    Public Enum VersionType
        
        <System.Xml.Serialization.XmlEnumAttribute("2.2.0")>  _
        Item220
    End Enum
End Namespace
