/*
 * Adapts a typed function to the untyped IFunctionEvaluator contract, with Evaluate passing
 * parameters and context unchanged to EvaluateCore and returning its T result as object.
 */
namespace SelnoTix.OverflightCost.NCalc
{
    using SelnoTix.OverflightCost.Core;

    public abstract class CustomFunctionEvaluator<T> : IFunctionEvaluator
    {
        public string Name { get; private set; }

        protected CustomFunctionEvaluator(string name)
        {
            Name = name;
        }

        public object Evaluate(object[] parameters, IReadOnlyCalculationContext context)
        {
            // A value-type T result is boxed here.
            return EvaluateCore(parameters, context);
        }

        protected abstract T EvaluateCore(object[] parameters, IReadOnlyCalculationContext context);
    }
}
