/*
 * Groups a list of Validation checks with a first-execution flag; the observable collection raises
 * change notifications when items are added or removed.
 */
using System.Collections.ObjectModel;

namespace AgilityDataManagement.Models.BotChecker
{
    public class BotChecker
    {
        public bool FirstTimeExecuted { get; set; }
        public ObservableCollection<Validation> Validations { get; set; } = new ObservableCollection<Validation>();
    }
}
