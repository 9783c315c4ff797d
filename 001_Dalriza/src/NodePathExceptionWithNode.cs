using System;

/// <summary>
/// Exception raised for a given node and property.
/// </summary>
public class NodePathExceptionWithNode : NodePathException
{
	/// <summary>
	/// Generic constructor
	/// </summary>
	/// <param name="sender"></param>
	/// <param name="message"></param>
	public NodePathExceptionWithNode(IModelNode sender, string message):base(StringTable.GetString("գؕىޔڔְٹ􀜷ٕזޖڶؙ۞ٹ%ڜ٭ٕזޖڶؙ۞ߴؓכӹݝٝ渂ޝ'$٭ݝڗؓ֓ܳܿӷ60ٓԝݱպ۸ڠ٭ݻݝؗؔؗٹݲё%ݸ۽֫ࢸٹݝ؏ؗد٭"),sender, message)
	{
	}
}
