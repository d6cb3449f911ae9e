/*
 * Turns a multi-binding of an item count and its collection into a row label. The collection's
 * element type picks recipe, room or user wording. The count against that kind's limit decides
 * between a prompt to create one and a plain count.
 */
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Windows.Data;
using QuaveTix.ViewModels;
using QuaveTix.ViewModels.Rooms;
using QuaveTix.ViewModels.Users;

namespace QuaveTix.ValueConverters
{
    public class NewRowConverter : IMultiValueConverter
    {
        /// <summary>
        /// Limits are compared with &gt;=, so a recipe count of 100 gives "Recipes (100/100)",
        /// while 42 gives "Click here to create a new recipe.  (42/100)".
        /// </summary>
        public static int MaxRecipes = 100;
        public static int MaxUsers = 50;

        public object Convert(object[] values, Type targetType,
            object parameter, CultureInfo culture)
        {
            // Stays empty when the first value is not an int or when the second value's collection
            // type matches none of the three checked.
            var ret = (object)string.Empty;

            var iCount = values[0];
            if (iCount is int)
            {
                var rCount = (int)iCount;
                if (values[1] is ObservableCollection<RecipeViewModel>)
                {
                    ret = rCount >= MaxRecipes
                        ? $"Recipes ({rCount}/{MaxRecipes})"
                        : $"Click here to create a new recipe.  ({rCount}/{MaxRecipes})";
                }
                else if (values[1] is ObservableCollection<RoomViewModel>)
                {
                    ret = rCount >= RoomsViewModel.MaxRooms
                        ? $"Rooms ({rCount}/{RoomsViewModel.MaxRooms})"
                        : $"Click here to create a new room.  ({rCount}/{RoomsViewModel.MaxRooms})";
                }
                else if (values[1] is ObservableCollection<UserViewModel>)
                {
                    ret = rCount >= MaxUsers
                        ? $"Users ({rCount}/{MaxUsers})"
                        : $"Click here to create a new user.  ({rCount}/{MaxUsers})";
                }
            }

            return ret;
        }

        public object[] ConvertBack(object value, Type[] targetTypes,
            object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
