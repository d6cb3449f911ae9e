/*
 * Provides IDataErrorInfo validation driven by a table of named validators that subclasses build
 * in GetValidators. Each entry pairs a validity flag with a function returning an error message.
 * Reading the indexer for a property runs its function and records whether it passed. It then
 * reruns the ViewIsValid entry so the overall ViewIsValid flag follows. Messages reach the view
 * only while EnableValidation is on.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using QuaveTix.Helpers;

namespace QuaveTix.ViewModels
{
    public abstract class ValidationViewModel : INotifyPropertyChanged, IDataErrorInfo
    {
        public event PropertyChangedEventHandler PropertyChanged;

        public bool EnableValidation
        {
            get => this.enableValidation;
            set
            {
                if (this.enableValidation == value)
                    return;

                this.enableValidation = value;
                // Raising "Item", the indexer's name, signals that per-property errors may have
                // changed now that they are shown or hidden.
                OnPropertyChanged("Item");
                OnPropertyChanged("EnableValidation");
            }
        }

        /// <summary>
        /// No object-level error is reported; all messages come from the indexer.
        /// </summary>
        public string Error => null;

        public bool ViewIsValid
        {
            get => this.viewIsValid;
            protected set
            {
                if (this.viewIsValid == value)
                    return;

                this.viewIsValid = value;
                OnPropertyChanged("ViewIsValid");
            }
        }

        protected Dictionary<string, KeyValuePairMutable<bool, Func<string>>> Validators
        {
            get => this.validators;
            set
            {
                if (Equals(this.validators, value))
                    return;

                this.validators = value;
                OnPropertyChanged("Item");
                OnPropertyChanged("Validators");
            }
        }


        private bool enableValidation;

        private bool viewIsValid;
        private Dictionary<string, KeyValuePairMutable<bool, Func<string>>> validators;

        public virtual string this[string columnName]
        {
            get
            {
                var message = string.Empty;
                if (this.Validators == null)
                {
                    // The table is built lazily on the first lookup, through the Validators
                    // setter, which also raises change notifications.
                    this.Validators = GetValidators();
                }

                if (this.Validators.TryGetValue(columnName, out var validator))
                {
                    message = validator.Value();
                    // An empty or null message counts as valid; the flag is kept for ViewValidator
                    // to combine.
                    validator.Key = string.IsNullOrEmpty(message);
                    // When the lookup was for ViewIsValid itself, its function has just run, so it
                    // is not called a second time.
                    if (columnName != "ViewIsValid" && this.Validators.ContainsKey("ViewIsValid"))
                    {
                        this.Validators["ViewIsValid"].Value();
                    }
                }

                // Validators run and flags update even while validation is disabled; only the
                // returned message is suppressed.
                return this.EnableValidation ? message : string.Empty;
            }
        }

        protected abstract Dictionary<string, KeyValuePairMutable<bool, Func<string>>> GetValidators();

        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected virtual string ViewValidator()
        {
            var valid = true;

            // Only flags recorded by earlier indexer lookups count, so a field never looked up
            // keeps whatever flag GetValidators gave it. Example: flags true and false give
            // ViewIsValid false and the message below.
            foreach (var validator in this.Validators.Where(v => v.Key != "ViewIsValid"))
            {
                valid &= validator.Value.Key;
            }

            this.ViewIsValid = valid;


            return valid ? "" : "Check that all required fields are filled in.";
        }

    }
}
