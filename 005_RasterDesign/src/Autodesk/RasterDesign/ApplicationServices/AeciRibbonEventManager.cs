/*
 * Routes ribbon variables and change notifications through two lazily created singletons.
 * AeciRibbonDataManager forwards reads and writes to AeciRibbonDataDictionary, which maps each
 * variable name to the provider that lists it. A write goes through only when
 * NativeMethods.CanModify on the active context returns true. AeciRibbonEventManager forwards to
 * AeciRibbonDictionary, which keeps a chain of reactors for each variable name plus one global
 * chain, and dispatchEvent calls the global chain before the chain for that name.
 */
using System.Collections;

namespace Autodesk.RasterDesign.ApplicationServices
{
	public class AeciRibbonDataManager
	{
		public static void addDataProvider(AeciIVariableWapper wrapper)
		{
			AeciRibbonDataDictionary.getInstance().addDataProvider(wrapper);
		}

		public static object getValue(string variableName)
		{
			return AeciRibbonDataDictionary.getInstance().getValue(variableName);
		}

		public static unsafe void setValue(string variableName, object value)
		{
			// If CanModify returns false, the write is dropped and the caller gets no signal.
			if (NativeMethods.CanModify(NativeMethods.GetActiveContext(), true))
			{
				AeciRibbonDataDictionary.getInstance().setValue(variableName, value);
			}
		}
	}

	internal class AeciRibbonDataDictionary
	{
		private static AeciRibbonDataDictionary instance = null;
		private Hashtable dataWrappers;

		private AeciRibbonDataDictionary()
		{
			dataWrappers = new Hashtable();
		}

		public static AeciRibbonDataDictionary getInstance()
		{
			// The first call builds the table from the seven providers below, in this order.
			if (instance == null)
			{
				instance = new AeciRibbonDataDictionary();
				instance.addDataProvider(new RSnapVariables());
				instance.addDataProvider(new IbVariables());
				instance.addDataProvider(new RemVariables());
				instance.addDataProvider(new SkVariables());
				instance.addDataProvider(new VtVariables());
				instance.addDataProvider(new MgVariables());
				instance.addDataProvider(new ImVariables());
			}
			return instance;
		}

		public void addDataProvider(AeciIVariableWapper wrapper)
		{
			string[] names = wrapper.valueNames();
			for (int i = 0; i < names.Length; i++)
			{
				// Add, not the indexer: a name that is already mapped throws ArgumentException
				// instead of replacing the earlier provider, including when addDataProvider is
				// called twice with the same provider.
				dataWrappers.Add(names[i], wrapper);
			}
		}

		public object getValue(string variableName)
		{
			if (!dataWrappers.ContainsKey(variableName))
				return null;
			return ((AeciIVariableWapper)dataWrappers[variableName]).getValue(variableName);
		}

		public void setValue(string variableName, object value)
		{
			if (dataWrappers.ContainsKey(variableName))
			{
				((AeciIVariableWapper)dataWrappers[variableName]).setValue(variableName, value);
			}
		}
	}

	public class AeciRibbonEventManager
	{
		public static void addListener(AeciIValueReactor reactor, string varName)
		{
			AeciRibbonDictionary.getInstance().addListener(reactor, varName);
		}

		public static void addGlobalListener(AeciIValueReactor reactor)
		{
			AeciRibbonDictionary.getInstance().addGlobalListener(reactor);
		}

		public static void dispatchEvent(string varName)
		{
			AeciRibbonDictionary.getInstance().dispatchEvent(varName);
		}
	}

	/// <summary>
	/// A singly linked list of reactors. addReactor walks to the tail, so delegateEvent calls
	/// reactors in the order they were added, and a reactor added twice is called twice.
	/// </summary>
	internal class AeciEventDelegator
	{
		private AeciIValueReactor m_reactor;
		private AeciEventDelegator next;

		public AeciEventDelegator(AeciIValueReactor reactor)
		{
			m_reactor = reactor;
			next = null;
		}

		public void addReactor(AeciIValueReactor reactor)
		{
			if (next == null)
				next = new AeciEventDelegator(reactor);
			else
				next.addReactor(reactor);
		}

		public void delegateEvent(string sVarName)
		{
			m_reactor.valueChange(sVarName);
			if (next != null)
				next.delegateEvent(sVarName);
		}
	}

	internal partial class AeciRibbonDictionary
	{
		private static AeciRibbonDictionary instance = null;
		private Hashtable eventDispatcher;
		private AeciEventDelegator globalEventListener;

		private AeciRibbonDictionary()
		{
			eventDispatcher = new Hashtable();
			globalEventListener = null;
		}

		public void addListener(AeciIValueReactor reactor, string varName)
		{
			if (eventDispatcher.ContainsKey(varName))
				((AeciEventDelegator)eventDispatcher[varName]).addReactor(reactor);
			else
				eventDispatcher.Add(varName, new AeciEventDelegator(reactor));
		}

		public void addGlobalListener(AeciIValueReactor reactor)
		{
			// The new delegator is kept only for the first global listener; each later one is
			// appended to the existing chain through addReactor.
			AeciEventDelegator delegator = new AeciEventDelegator(reactor);
			if (globalEventListener == null)
				globalEventListener = delegator;
			else
				globalEventListener.addReactor(reactor);
		}

		public void dispatchEvent(string sVarName)
		{
			if (globalEventListener != null)
				globalEventListener.delegateEvent(sVarName);
			if (eventDispatcher.ContainsKey(sVarName))
				((AeciEventDelegator)eventDispatcher[sVarName]).delegateEvent(sVarName);
		}
	}
}
