/*
 * An EventArgs subclass that carries no data beyond the base.
 */
using System;

namespace Models
{  
    public class OrderServiceEventArgs : EventArgs
    {    
        public OrderServiceEventArgs()
        {

        }

    }
}
