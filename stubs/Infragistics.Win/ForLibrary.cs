// Stands in for the control suite's shared types (Infragistics.Win) that the library part (001) and its toolbar,
// tree and editor stand-ins call: only the members they call. The grid worktree owns these types; this file adds
// what the library needs until their part lands.
using System;
using System.Collections;

namespace Infragistics.Win
{
	public enum DropDownStyle
	{
		Default,
		DropDown,
		DropDownList,
	}
}
