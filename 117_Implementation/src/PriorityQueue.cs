/*
 * Keeps the items in a list laid out as a binary heap, smallest at index 0, plus a dictionary from
 * each item to its current list index. That index lets DecreaseKey find an item without searching.
 * Enqueue appends and sifts up. Dequeue swaps the root with the last slot, removes it and sifts
 * down. Swap is the only place that moves items, and it updates both structures together.
 */
using System;
using System.Collections.Generic;

namespace PriorityQueue
{
    /// <summary>
    /// Binary min-heap ordered by the items' CompareTo. DecreaseKey moves an item up after its key
    /// has been lowered outside the queue (Dijkstra's PriorityElement reads its key from a table).
    /// </summary>
    public class PriorityQueue<T> where T : IComparable<T>
    {
        private readonly List<T> heap = new List<T>();
        /// <summary>
        /// Items are dictionary keys, so they must be distinct by equality; enqueuing an equal item
        /// again overwrites its recorded index.
        /// </summary>
        private readonly Dictionary<T, int> positions = new Dictionary<T, int>();

        public int Count()
        {
            return heap.Count;
        }

        public void Enqueue(T item)
        {
            heap.Add(item);
            positions[item] = heap.Count - 1;
            SiftUp(heap.Count - 1);
        }

        public T Dequeue()
        {
            if (heap.Count == 0)
                throw new InvalidOperationException("The priority queue is empty");
            T first = heap[0];
            // Example: heap [1,4,2,7] becomes [7,4,2,1], loses 1, and then sifts 7 down past its
            // smaller child 2 to give [2,4,7].
            int last = heap.Count - 1;
            Swap(0, last);
            heap.RemoveAt(last);
            positions.Remove(first);
            if (heap.Count > 0)
                SiftDown(0);
            return first;
        }

        /// <summary>
        /// Only moves the item up, so its key must have become smaller; an item not in the queue
        /// throws KeyNotFoundException.
        /// </summary>
        public void DecreaseKey(T item)
        {
            SiftUp(positions[item]);
        }

        private void SiftUp(int i)
        {
            while (i > 0)
            {
                // Parent of index 5 is 2; indexes 1 and 2 share parent 0.
                int parent = (i - 1) / 2;
                if (heap[i].CompareTo(heap[parent]) >= 0)
                    return;
                Swap(i, parent);
                i = parent;
            }
        }

        private void SiftDown(int i)
        {
            while (true)
            {
                int smallest = i;
                int left = 2 * i + 1, right = left + 1;
                if (left < heap.Count && heap[left].CompareTo(heap[smallest]) < 0)
                    smallest = left;
                if (right < heap.Count && heap[right].CompareTo(heap[smallest]) < 0)
                    smallest = right;
                if (smallest == i)
                    return;
                Swap(i, smallest);
                i = smallest;
            }
        }

        private void Swap(int a, int b)
        {
            T item = heap[a];
            heap[a] = heap[b];
            heap[b] = item;
            positions[heap[a]] = a;
            positions[heap[b]] = b;
        }
    }
}
