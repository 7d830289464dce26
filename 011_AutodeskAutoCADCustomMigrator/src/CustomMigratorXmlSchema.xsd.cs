using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Xml.Serialization.Advanced;

/// <remarks/>
[GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[SerializableAttribute()]
[XmlTypeAttribute(AnonymousType=true)]
public enum MigrationAppProfileRegNodeRegTree {
	
	/// <remarks/>
	HKLM,
	
	/// <remarks/>
	HKCU,
}


/// <remarks/>
[GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[SerializableAttribute()]
[XmlTypeAttribute(AnonymousType=true)]
public enum MigrationAppProfileToolPaletteIDsItemType {
	
	/// <remarks/>
	Tool,
	
	/// <remarks/>
	Palette,
	
	/// <remarks/>
	Category,
	
	/// <remarks/>
	Catalog,
	
	/// <remarks/>
	Package,
}


/// <remarks/>
[GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[SerializableAttribute()]
[XmlTypeAttribute(AnonymousType=true)]
public enum MigrationAppProfileTransRuleAction {
	
	/// <remarks/>
	Copy,
	
	/// <remarks/>
	Migrate,
	
	/// <remarks/>
	ForceMigrate,
	
	/// <remarks/>
	Ignore,
	
	/// <remarks/>
	ZipMigrate,
}
