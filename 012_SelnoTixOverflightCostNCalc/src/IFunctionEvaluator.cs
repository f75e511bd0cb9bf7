namespace SelnoTix.OverflightCost.NCalc
{
    using SelnoTix.OverflightCost.Core;

    /// <summary>
    /// A custom function that formulas may call by its name; the engine hands it the evaluated
    /// arguments and the calculation context.
    /// </summary>
    public interface IFunctionEvaluator
    {
        string Name { get; }

        object Evaluate(object[] parameters, IReadOnlyCalculationContext context);
    }
}
