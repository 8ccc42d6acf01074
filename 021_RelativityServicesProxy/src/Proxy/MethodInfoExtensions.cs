using System.Reflection;
using System.Threading.Tasks;

namespace Relativity.Services.Proxy
{
	public static class MethodInfoExtensions
	{
		/// <summary>
		/// Gives T of a method returning <see cref="Task{T}"/>; a method returning a plain <see cref="Task"/> gives
		/// <see cref="Task"/> itself.
		/// </summary>
		public static System.Type GetMethodTaskInnerReturnType(this MethodInfo method)
		{
			System.Type returnType = method.ReturnType;
			if (returnType.IsGenericType && returnType.GetGenericTypeDefinition() == typeof(Task<>))
			{
				return returnType.GetGenericArguments()[0];
			}

			return typeof(Task);
		}
	}
}
