using System;
using System.Reflection;
using System.Collections;
using Dalriza.Command;

/// <summary>
/// Maps the attributed methods of a type to command ids and dispatches commands to them.
/// Unhandled commands are passed on to the next router in the chain.
/// </summary>
public class ChainedCommandRouter
{
	protected Type targetType;
	protected Hashtable methodTable;
	protected ChainedCommandRouter nextHandler = null;
	protected MethodInvokeHandler methodInvoker = null;

	public ChainedCommandRouter(Type itemsType, MethodInvokeHandler invoker, ChainedCommandRouter next)
	{
		targetType = itemsType;
		methodInvoker = invoker;
		nextHandler = next;
	}
	
	public bool Handle(object sender, CommandDefinition command, CommandHandleCode rcode, object param)
	{
		MapAttributedMethods();
		bool handled = Dispatch(sender, command, rcode, param);
		if(!handled && nextHandler != null)
		{
			handled = nextHandler.Handle(sender, command, rcode, param);
		}
		return handled;
	}

	// find all commands marked in the target type
	public void MapAttributedMethods()
	{
		if(methodTable == null)
		{
			methodTable = new Hashtable(10);
			if(targetType != null)
			{
				MethodInfo [] methods = targetType.GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly);
				foreach(MethodInfo method in methods)
				{
					object [] attributes = method.GetCustomAttributes(false);
					foreach(object attrib in attributes)
					{
						if(attrib is ValueFlagAttribute)
						{
							ValueFlagAttribute smAttrib = (ValueFlagAttribute)attrib;
							RegisterCommandMethod(method, smAttrib.Id, smAttrib.Flag);
						}
						else if(attrib is CommandIdAttribute)
						{
							RegisterArgsMethod(method, ((CommandIdAttribute)attrib).Id);
						}
						else if(attrib is RangeAttribute)
						{
							RangeAttribute casted = (RangeAttribute)attrib;
							RegisterCommandMethodRange(method, casted.OptionID, casted.Maximum, casted.Inclusive);
						}
						else if(attrib is CommandRangeAttribute)
						{
							CommandRangeAttribute casted = (CommandRangeAttribute)attrib;
							RegisterArgsMethodRange(method, casted.Start, casted.End);
						}
						else if(attrib is OrderAttribute)
						{
							OrderAttribute casted = (OrderAttribute)attrib;
							RegisterNotifyMethod(method, casted.Order);
						}
					}
				}
			}
		}
	}

	protected HandlerMethodList GetEntry(long key)
	{
		return (HandlerMethodList) methodTable[key];
	}

	// based on the handling code, invoke methods in HandlerMethodList
	protected bool Dispatch(object sender, CommandDefinition command, CommandHandleCode rcode, object param)
	{
		if(command == null)
		{
			return false;
		}
		if(rcode == CommandHandleCode.UpdateUI)
		{
			bool handled = false;
			HandlerMethodList group = GetEntry(command.CommandId);
			if(group != null)
			{
				handled = group.Execute(sender, methodInvoker, command, param); 
			}

			return handled;
		}

		else if(rcode == CommandHandleCode.CanExecute)
		{
			HandlerMethodList group = GetEntry(command.CommandId);
			return group != null;
		}

		else if(rcode == CommandHandleCode.Execute)
		{
			bool handled = false;
			HandlerMethodList group = GetEntry(command.CommandId);
			if(group != null)
			{
				handled = group.Query(sender, methodInvoker, command, param); 
			}
			return handled;
		}

		else if(rcode == CommandHandleCode.NotifyEvent)
		{
			bool handled = false;
			HandlerMethodList group = GetEntry(command.CommandId);
			if(group != null)
			{
				handled = group.Notify(sender, methodInvoker, command, param); 
			}
			return handled;
		}
		return false;
	}


	// adds a method taking the command, optionally followed by an object parameter
	protected void RegisterCommandMethod(MethodInfo method, long group, bool IncludeSenderObject)
	{
		ParameterInfo[] param = method.GetParameters();

		// must be command or command & object - no others
		if(IncludeSenderObject == false)
		{
			if(param.Length != 1 || param[0].ParameterType != typeof(CommandDefinition))
			{
				return;
			}
		}
		else 
		{
			if(param.Length != 2 || param[0].ParameterType != typeof(CommandDefinition) || param[1].ParameterType != typeof(object))
			{
				return;
			}
		}

		// ok argument is good
		HandlerMethodList mGroup = methodTable[group] as HandlerMethodList;
		if(mGroup == null)
		{
			mGroup = new HandlerMethodList();
			methodTable[group] = mGroup;
		}
		if(IncludeSenderObject)
		{
			mGroup.AddQueryWithDataMethod(method);
		}
		else
		{
			mGroup.AddQueryMethod(method);
		}
	}

	protected void RegisterCommandMethodRange(MethodInfo method, long startGroup, long endGroup, bool IncludeSenderObject)
	{
		for(long l = startGroup; l <= endGroup ; l ++)
		{
			RegisterCommandMethod(method, l, IncludeSenderObject);
		}
	}

	// adds a method taking a CommandContext
	protected void RegisterArgsMethod(MethodInfo method, long group)
	{
		ParameterInfo[] param = method.GetParameters();

		if(param.Length != 1 || param[0].ParameterType != typeof(CommandContext))
		{
			return;
		}
		// ok argument is good
		HandlerMethodList mGroup = methodTable[group] as HandlerMethodList;
		if(mGroup == null)
		{
			mGroup = new HandlerMethodList();
			methodTable[group] = mGroup;
		}
		mGroup.AddCommandMethod(method);
	}

	protected void RegisterArgsMethodRange(MethodInfo method, long startGroup, long endGroup)
	{
		for(long l = startGroup; l <= endGroup ; l ++)
		{
			RegisterArgsMethod(method, l);
		}
	}

	// adds a method taking a CommandEvent
	protected void RegisterNotifyMethod(MethodInfo method, long group)
	{
		ParameterInfo[] param = method.GetParameters();

		if(param.Length != 1 || param[0].ParameterType != typeof(CommandEvent))
		{
			return;
		}
		HandlerMethodList mGroup = methodTable[group] as HandlerMethodList;
		if(mGroup == null)
		{
			mGroup = new HandlerMethodList();
			methodTable[group] = mGroup;
		}
		mGroup.AddNotifyMethod(method);
	}
}
