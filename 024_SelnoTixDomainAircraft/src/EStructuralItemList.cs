using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;
using YAXLib;
using System;
using SelnoTix.Domain.Aircraft.Ressources;
using System.ComponentModel;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// STructure Lsit Objects contains a collection of different Structure Items (Fuel Tanks, Cargo and Pax Compartments and Crew)
    /// This structure list can then be used to perform different operations on the items, for instance calculating the total Weight of all items.
    /// </summary>
    public abstract class EStructuralItemList<T> : IEnumerable<T>, INotifyPropertyTransactionEnabledObject where T : EStructuralItem
    {
        /// <summary>
        /// Items which are contained in the structure profile
        /// </summary>
        private List<T> m_StructuralItems;
        /// <summary>
        /// Transaction Controller
        /// </summary>
        private ITransactionController m_Subject;

        /// <summary>
        /// DO NOT DELETE CONSTRUCTORS -> YAMLSERIALIZATION IS USED
        /// </summary>
        protected EStructuralItemList()
        {
            // The parameterless constructor is needed for serialization.
            this.m_StructuralItems = new List<T>();
        }

        /// <summary>
        /// Assigning through the property also pushes the current controller, which is null at this
        /// point.
        /// </summary>
        protected EStructuralItemList(List<T> items)
        {
            this.StructuralItems = items;
        }
        
        /// <summary>
        /// Adds structures to the list
        /// </summary>
        /// <param name="item">Item to be added</param>
        public void AddStructure(T item)
        {
            // The item takes the list's controller and loses its own, even when the list's
            // controller is null.
            this.StructuralItems.Add(item);
            item.TransactionController = this.TransactionController;
        }

        /// <summary>
        /// The cast throws InvalidCastException for an item that is not a T, before anything is
        /// added.
        /// </summary>
        public void AddStructure(EStructuralItem item)
        {
            this.m_StructuralItems.Add((T)item);
            item.TransactionController = this.TransactionController;
        }

        #region Properties
        /// <summary>
        /// List of structure items
        /// </summary>
        public List<T> StructuralItems
        {
            get
            {
                return this.m_StructuralItems;
            }
            // Replacing the list hands the current controller to every new item. A null list is
            // skipped there.
            set
            {
                this.m_StructuralItems = value;
                this.updateItemsSubject();
            }
        }

        /// <summary>
        /// The total weight of all items contained in the structure items list
        /// </summary>
        public ASMass TotalWeight
        {
            get
            {
                ASMass mass = ASMass.Create();
                foreach (T item in this.m_StructuralItems)
                {
                    mass += item.calculateWeight();
                }
                return mass;
            }
        }
        #endregion

        #region Methods
        public T GetCompartmentById(int id)
        {
            // Returns null when no item matches and throws InvalidOperationException when two
            // items share the id.
            return this.SingleOrDefault(c => c.Specification.Id == id);
        }

        public IEnumerable<T> GetCompartmentByName(string name)
        {
            // Exact, case-sensitive match that may return several items. A null Identifier throws
            // when enumerated.
            return this.Where(c => c.Specification.Identifier.Equals(name));
        }

        /// <summary>
        /// Returns the Enumerator of the Structure List Object
        /// </summary>
        /// <returns>Enumerator</returns>
        public IEnumerator<T> GetEnumerator()
        {
            // Runs over a read-only view of the live list, so adding an item during a foreach
            // throws InvalidOperationException.
            return this.m_StructuralItems.AsReadOnly().GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }
        #endregion

        #region Private methods
        /// <summary>
        /// Manages the Transaction Controller in all Items of the list
        /// </summary>
        protected virtual void updateItemsSubject()
        {
            if(this.m_StructuralItems != null)
            {
                foreach (T item in this.m_StructuralItems)
                {
                    item.TransactionController = this.TransactionController;
                }
            }
        }
        #endregion

        #region NotifyPropertyEnabledObject Methods

        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return PropertyChanged;
        }

        [YAXDontSerialize]
        public ITransactionController TransactionController {
            get
            {
                return this.m_Subject;
            }
            set
            {
                this.m_Subject = value;
                this.updateItemsSubject();
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        #endregion
    }
}
