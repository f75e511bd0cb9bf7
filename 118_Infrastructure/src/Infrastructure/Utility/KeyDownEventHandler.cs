using System.Windows.Input;

namespace Infrastructure.Utility
{
    /// <summary>
    ///     This class replaces the WPF TextCompositionEventHandler since it can't pass
    ///     the key that was pressed into the event funtion. We need to know which key
    ///     was pressed to be able to make a special event for when the user goes from a numeric
    ///     to non-numeric character.
    ///     An example of where we need this is when the user has an airport with suffix text and is then
    ///     writing digits in the suffix text we need to tell the controller to update the text and check the
    ///     input and then when the user started to write non-numeric characters the text control shall again update its
    ///     bindings.
    /// </summary>
    public delegate void KeyDownEventHandler(object sender, KeyDownEventArgs e);
}
