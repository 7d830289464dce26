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


[GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[SerializableAttribute()]
[XmlTypeAttribute(AnonymousType=true)]
[XmlRootAttribute(Namespace="", IsNullable=false)]
public partial class Migration {
	
	[XmlElementAttribute("AppProfile")]
	public MigrationAppProfile[] AppProfile;
	
	[XmlAttributeAttribute()]
	public string FileVersion;
}


[GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[SerializableAttribute()]
[XmlTypeAttribute(AnonymousType=true)]
public partial class MigrationAppProfile {
	
	[XmlElementAttribute("TransRule")]
	public MigrationAppProfileTransRule[] TransRule;
	
	[XmlElementAttribute("EnvVar")]
	public MigrationAppProfileEnvVar[] EnvVar;
}


[GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[SerializableAttribute()]
[XmlTypeAttribute(AnonymousType=true)]
public partial class MigrationAppProfileTransRule {
	
	[XmlAttributeAttribute()]
	public string SrcRegKey;
	
	[XmlAttributeAttribute()]
	public string DefaultLocation;
	
	[XmlAttributeAttribute()]
	public MigrationAppProfileTransRuleAction Action;
	
	[XmlAttributeAttribute()]
	public string Extension;
}


[GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[SerializableAttribute()]
[XmlTypeAttribute(AnonymousType=true)]
public partial class MigrationAppProfileEnvVar {
	
	[XmlAttributeAttribute()]
	public string Name;
	
	[XmlAttributeAttribute()]
	public string Value;
}
