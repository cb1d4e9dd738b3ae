/*
 * Maps each service type to one provider object, which must be an instance of that type; adding
 * again under a registered type replaces the earlier provider.
 */
using System;
using System.Collections.Generic;

namespace Microsoft.Xna.Framework
{
	public partial class GameServiceContainer : IServiceProvider
	{
		#region Private Fields

		private Dictionary<Type, object> services = new Dictionary<Type, object>();

		#endregion

		#region Public Methods

		public void AddService(Type type, object provider)
		{
			if (type == null)
			{
				throw new ArgumentNullException("type");
			}
			if (provider == null)
			{
				throw new ArgumentNullException("provider");
			}
			if (!type.IsInstanceOfType(provider))
			{
				throw new ArgumentException();
			}
			services[type] = provider;
		}

		public object GetService(Type type)
		{
			if (type == null)
			{
				throw new ArgumentNullException("type");
			}
			// An unregistered type returns null instead of throwing.
			if (services.ContainsKey(type))
			{
				return services[type];
			}
			return null;
		}

		public void RemoveService(Type type)
		{
			if (type == null)
			{
				throw new ArgumentNullException("type");
			}
			// Removing a type that was never added does nothing.
			services.Remove(type);
		}

		#endregion
	}
}
