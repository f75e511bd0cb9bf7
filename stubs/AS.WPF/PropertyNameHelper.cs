// Stand-in for the in-house AS.WPF library's PropertyNameHelper, which is not in the repository: only the
// member that the flight planning module (112) calls. It names a property as "Class.Property", the form in
// which 112's view models raise and compare their map-option change notices.
using System;
using System.Linq.Expressions;

namespace AS.WPF
{
    public static class PropertyNameHelper
    {
        /// <summary>"TClass.Property" for the property that the expression reads (t => t.P, or a captured P).</summary>
        public static string GetClassAndPropertyName<TClass, TProperty>(Expression<Func<TClass, TProperty>> property)
        {
            Expression body = property.Body;
            if (body is UnaryExpression unary)
            {
                body = unary.Operand;
            }
            if (!(body is MemberExpression member))
            {
                throw new ArgumentException("The expression does not read a property.", nameof(property));
            }
            return typeof(TClass).Name + "." + member.Member.Name;
        }
    }
}
