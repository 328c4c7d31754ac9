/*
 * Static helpers that place array copying, monitor signalling, dictionary access and socket peer
 * lookup behind small methods, plus short aliases that only forward to them. Wait, Sleep and
 * NotifyAll act on the Monitor of the object passed in, so the caller must already hold that
 * object's lock.
 */
using System;
using System.Net.Sockets;
using System.Collections;
using System.Threading;

namespace nsoftware.core {
    class SystemHelper
    {
        public static void ArrayCopy(byte[] source, int sourceOffset, byte[] target, int targetOffset, int length)
       {
           Array.Copy(source, sourceOffset, target, targetOffset, length);
      }
      public static Thread CurrentThread()
       {
           return Thread.CurrentThread;
       }
       public static void NotifyAll(Object monitor)
       {
           Monitor.PulseAll(monitor);
       }
       public static void Wait(Object monitor, int timeout)
       {
           Monitor.Wait(monitor, timeout);
       }
       public static Object Get(IDictionary map, Object key)
       {
           return map[key];
       }
       public static void Put(IDictionary map, Object key, Object value)
       {
           map[key] = value;
       }
       public static IEnumerator Keys(IDictionary map)
       {
           // A Hashtable is cloned before its keys are enumerated, so the caller may add or remove
           // entries while walking them. Any other IDictionary is enumerated live.
           if (map is Hashtable)
           {
               map = (Hashtable)((Hashtable)map).Clone();
           }
           return map.Keys.GetEnumerator();
       }
       public static int Count(IDictionary map)
       {
           return map.Count;
       }
       public static String RemoteAddress(Socket socket)
       {
           // With no socket or no remote end point, ibp41d4.hx is returned. Otherwise the end
           // point is read as an IPEndPoint.
           if (socket == null || socket.RemoteEndPoint == null) {
          	return ibp41d4.hx;
          } else {
          	return ((System.Net.IPEndPoint)socket.RemoteEndPoint).Address.ToString();
          }
       }
       public static int RemotePort(Socket socket)
       {
           // Port 0 is returned for the same missing socket or end point.
           if (socket == null || socket.RemoteEndPoint == null)
               return 0;
           else
               return ((System.Net.IPEndPoint)socket.RemoteEndPoint).Port;
       }

       // Names the callers use.
       public static Thread a()
       {
           return CurrentThread();
       }
       public static void a(Object monitor)
       {
           NotifyAll(monitor);
       }
       public static void a(Object monitor, int timeout)
       {
           Wait(monitor, timeout);
       }
       /// <summary>
       /// This waits on the monitor rather than sleeping the thread. It needs the lock and returns
       /// early when the monitor is pulsed.
       /// </summary>
       public static void Sleep(Object monitor, int timeout)
       {
           Wait(monitor, timeout);
       }
       public static Object a(IDictionary map, Object key)
       {
           return Get(map, key);
       }
       /// <summary>
       /// The int key is boxed, so entries stored under other numeric types, such as long, do not
       /// match it.
       /// </summary>
       public static Object a(IDictionary map, int key)
       {
           return Get(map, key);
       }
       public static void a(IDictionary map, Object key, Object value)
       {
           Put(map, key, value);
       }
       public static int a(IDictionary map)
       {
           return Count(map);
       }
       public static IEnumerator b(IDictionary map)
       {
           return Keys(map);
       }
       public static int a(Socket socket)
       {
           return RemotePort(socket);
       }
       public static String b(Socket socket)
       {
           return RemoteAddress(socket);
       }
    }
}
